Imports System.IO
Imports System.Xml.Serialization

Public Class LanguagesTests

    ''' <summary>
    ''' Wrapper that gives XmlSerializer a root element holding one Languages value.
    ''' </summary>
    Public Class ConLingua
        Public Property Lingua As Languages
    End Class

    <Theory>
    <InlineData("Italiano", 0)>
    <InlineData("it_IT", 0)>
    <InlineData("English", 1)>
    <InlineData("EN", 1)>
    Public Sub EveryAliasIsReadBack(nome As String, valore As Integer)
        Dim xs As New XmlSerializer(GetType(ConLingua))
        Dim xml As String = "<ConLingua><Lingua>" & nome & "</Lingua></ConLingua>"
        Dim r = CType(xs.Deserialize(New StringReader(xml)), ConLingua)
        ' Two spellings map to each value: Italiano and it_IT to 0, English and EN to 1.
        Assert.Equal(valore, CInt(r.Lingua))

        Dim sw As New StringWriter()
        xs.Serialize(sw, r)
        ' Written back and read again, the value must stay the same whichever alias was read.
        Dim again = CType(xs.Deserialize(New StringReader(sw.ToString())), ConLingua)
        Assert.Equal(r.Lingua, again.Lingua)
    End Sub

End Class
