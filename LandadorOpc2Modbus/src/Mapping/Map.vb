Imports System.Xml.Serialization

Namespace Mapping
''' <summary>
''' One side of a <see cref="Mapping"/>: an OPC DA item, AE condition or UA item property, or a
''' Modbus variable. A side that sees its value change hands it to the other side through
''' MappedVar.Write.
''' </summary>
Public MustInherit Class Map
    Implements IDisposable

    ''' <summary>
    ''' The other side of the mapping, set by Mapping. Dispose clears it, which stops the hand-over
    ''' even though the subclasses keep their event handlers.
    ''' </summary>
    <XmlIgnore>
    Public Property MappedVar As Map

    ''' <summary>What identifies the side in the project, saved and looked up again on load.</summary>
    Public MustOverride ReadOnly Property Parameters As List(Of String)

    ''' <summary>The side as text for the user, e.g. "Server|Group|Item|Value".</summary>
    Public MustOverride ReadOnly Property ParametersToString As String

    ''' <summary>Writes a value coming from the other side.</summary>
    Public MustOverride Sub Write(o As Object)

    Public MustOverride ReadOnly Property IsWritable As Boolean

    Public MustOverride Function GetValue() As Object

    Public Overridable Function GetValueToString() As String
        Dim v = GetValue()
        Return If(v Is Nothing, String.Empty, v.ToString)
    End Function

    Public MustOverride Function GetQuality() As Quality

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        MappedVar = Nothing
    End Sub

End Class
End Namespace
