Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Server
Public Class LandadorServerConfiguration
#Region "Costruttore"
    Public Sub New()
        initialize_internal()
    End Sub
    ''' <summary>
    ''' Deserialization does not call the constructor, so this hook runs the same setup beforehand.
    ''' </summary>
    <OnDeserializing()>
    Private Sub Initialize(ByVal context As StreamingContext)
        initialize_internal()
    End Sub
    Private Sub initialize_internal()
    End Sub
#End Region

End Class
End Namespace
