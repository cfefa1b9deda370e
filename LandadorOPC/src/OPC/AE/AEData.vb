Namespace OPC.AE

    ''' <summary>
    ''' A node of the server's area space, with its sub-areas and sources.
    ''' </summary>
    Public Class Area
        Public Property Name As String = String.Empty
        Public Property QualifiedName As String = String.Empty
        Public ReadOnly Property Areas As New List(Of Area)
        Public ReadOnly Property Sources As New List(Of Source)

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' An event category of the server, with its attributes and, for condition events, its
    ''' condition names.
    ''' </summary>
    Public Class Category
        Public Property Name As String = String.Empty
        Public Property ID As Integer
        Public Property EventType As EventType = EventType.Simple
        Public ReadOnly Property Attributes As New List(Of Attribute)
        Public ReadOnly Property Conditions As New List(Of ConditionName)

        Public Sub New()
        End Sub

        Public Sub New(name As String, id As Integer, eventType As EventType)
            Me.Name = name
            Me.ID = id
            Me.EventType = eventType
        End Sub

        ''' <summary>
        ''' IDs of the attributes in list order, as GetConditionState asks for them.
        ''' </summary>
        Public Function AttributeIDs() As List(Of Integer)
            Return Attributes.ConvertAll(Function(a) a.ID)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' An event attribute of a category: description, ID and VARTYPE.
    ''' </summary>
    Public Class Attribute
        Public Property Name As String = String.Empty
        Public Property ID As Integer
        Public Property DataType As Short

        Public Sub New()
        End Sub

        Public Sub New(name As String, id As Integer, dataType As Short)
            Me.Name = name
            Me.ID = id
            Me.DataType = dataType
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' A condition name with the category it belongs to and its subcondition names.
    ''' </summary>
    Public Class ConditionName
        Public Property Name As String = String.Empty
        Public Property CategoryID As Integer = -1
        Public ReadOnly Property SubConditions As New List(Of SubconditionName)

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Current value of one attribute of a condition (ResultID is its error code).
    ''' </summary>
    Public Class AttributeValue
        Public Property ID As Integer
        Public Property Value As Object
        Public Property ResultID As Integer
    End Class

End Namespace
