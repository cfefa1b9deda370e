' Holds per-project settings: a Project reference that is kept out of XML serialization, and a
' serialized DateTimeFormats value.
Imports Landador.Utility
Namespace Driver
Public Class ProjectOptions
    Private mParent As Project = Nothing


#Region "Properties"
    ''' <summary>
    ''' XmlSerializer skips this property, so a deserialized instance has Parent as Nothing until it
    ''' is assigned.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Project
        Get
            Return mParent
        End Get
        Set(ByVal value As Project)
            mParent = value
        End Set
    End Property
    ''' <summary>
    ''' Created up front so DateTimeFormat is not Nothing on a new instance.
    ''' </summary>
    Private mDateTimeFormat As New DateTimeFormats
    Public Property DateTimeFormat() As DateTimeFormats
        Get
            Return mDateTimeFormat
        End Get
        Set(ByVal value As DateTimeFormats)
            mDateTimeFormat = value
        End Set
    End Property


#End Region


End Class
End Namespace
