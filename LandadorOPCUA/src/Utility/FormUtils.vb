Imports Opc.Ua

Namespace Utility
''' <summary>
''' Texts of OPC UA types and attribute values as the forms show them, and the conversion of a
''' value entered in a form to the type of a variable.
''' </summary>
Public NotInheritable Class FormUtils

    Private Sub New()
    End Sub

    ''' <summary>
    ''' "Int32", "Double[]", "Byte[,]"; "Unknown" when the type is not known.
    ''' </summary>
    Public Shared Function TypeInfoToString(ByVal typeInfo As TypeInfo) As String
        If typeInfo Is Nothing OrElse typeInfo.BuiltInType = BuiltInType.Null Then Return "Unknown"
        Dim name As String = typeInfo.BuiltInType.ToString()
        Select Case typeInfo.ValueRank
            Case ValueRanks.OneOrMoreDimensions, ValueRanks.OneDimension
                Return name & "[]"
            Case Is > ValueRanks.OneDimension
                Return name & "[" & New String(","c, typeInfo.ValueRank - 1) & "]"
            Case Else
                Return name
        End Select
    End Function

    ''' <summary>
    ''' The name of a value rank ("Scalar", "OneDimension"...); "n Dimensions" above two.
    ''' </summary>
    Public Shared Function ValueRankToString(ByVal valueRank As Integer) As String
        Select Case valueRank
            Case ValueRanks.ScalarOrOneDimension : Return "ScalarOrOneDimension"
            Case ValueRanks.Any : Return "Any"
            Case ValueRanks.Scalar : Return "Scalar"
            Case ValueRanks.OneOrMoreDimensions : Return "OneOrMoreDimensions"
            Case ValueRanks.OneDimension : Return "OneDimension"
            Case ValueRanks.TwoDimensions : Return "TwoDimensions"
            Case Else : Return valueRank & " Dimensions"
        End Select
    End Function

    ''' <summary>
    ''' Converts a value to the type of typeInfo. A text for an array or a ByteString is split at
    ''' ';' ("1;2;3"), as are the parts given in a String(); a scalar takes the first element of an
    ''' array. Throws InvalidCastException/FormatException when a part does not convert.
    ''' </summary>
    Public Shared Function CastTypeInfo(ByVal typeInfo As TypeInfo, ByVal value As Object) As Object
        If value Is Nothing OrElse typeInfo Is Nothing OrElse typeInfo.BuiltInType = BuiltInType.Null Then Return value
        If typeInfo.BuiltInType = BuiltInType.ByteString AndAlso typeInfo.ValueRank = ValueRanks.Scalar Then
            If TypeOf value Is Byte() Then Return value
            Return TypeInfo.Cast(toParts(value), BuiltInType.Byte)
        End If
        If typeInfo.ValueRank >= ValueRanks.OneOrMoreDimensions Then
            Return TypeInfo.Cast(toParts(value), typeInfo.BuiltInType)
        End If
        If TypeOf value Is Array AndAlso Not TypeOf value Is Byte() Then
            Dim a As Array = DirectCast(value, Array)
            If a.Length = 0 Then Return Nothing
            value = a.GetValue(0)
        End If
        Return TypeInfo.Cast(value, typeInfo.BuiltInType)
    End Function

    Private Shared Function toParts(ByVal value As Object) As Object()
        If TypeOf value Is String Then Return CStr(value).Split(";"c)
        If TypeOf value Is Array Then Return DirectCast(value, Array).Cast(Of Object)().ToArray()
        Return New Object() {value}
    End Function

    ''' <summary>
    ''' The text of an attribute value: names for NodeClass, DataType (the type's display name,
    ''' read through the session), ValueRank and the access levels; other values as text, arrays
    ''' as "{a; b}".
    ''' </summary>
    Public Shared Function AttributeToString(ByVal session As Global.Opc.Ua.Client.Session, ByVal attributeId As UInteger, ByVal value As [Variant]) As String
        Dim v As Object = value.Value
        If v Is Nothing Then Return String.Empty
        Select Case attributeId
            Case Attributes.NodeClass
                Return CType(CInt(v), NodeClass).ToString()
            Case Attributes.DataType
                Dim id As NodeId = TryCast(v, NodeId)
                If id IsNot Nothing AndAlso session IsNot Nothing Then
                    Dim node As INode = session.NodeCache.Find(id)
                    If node IsNot Nothing AndAlso node.DisplayName IsNot Nothing Then Return node.DisplayName.Text
                End If
                Return v.ToString()
            Case Attributes.ValueRank
                Return ValueRankToString(CInt(v))
            Case Attributes.AccessLevel, Attributes.UserAccessLevel
                Dim level As Byte = CByte(v)
                Dim parts As New List(Of String)
                If (level And AccessLevels.CurrentRead) <> 0 Then parts.Add("Readable")
                If (level And AccessLevels.CurrentWrite) <> 0 Then parts.Add("Writeable")
                If parts.Count = 0 Then Return "None"
                Return String.Join(", ", parts)
            Case Else
                Return Global.Landador.Utils.Converter.AllToString(v)
        End Select
    End Function

End Class
End Namespace
