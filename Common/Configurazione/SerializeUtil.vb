Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Configurazione

    ''' <summary>
    ''' XML files of the projects. An object that implements <see cref="IConfigurationFile"/> is
    ''' written inside a ConfigurationFile element, after its ConfigurationInfo header (which its own
    ''' read-only property keeps out of the XmlSerializer); reading gives the header back through
    ''' SetConfigurationInfo. Any other object is written as a plain XmlSerializer document.
    ''' </summary>
    Public NotInheritable Class SerializeUtil

        Private Const ROOT As String = "ConfigurationFile"

        Private Sub New()
        End Sub

        Public Shared Sub WriteToFile(fileName As String, obj As Object)
            Dim settings As New XmlWriterSettings With {.Indent = True}
            Using writer As XmlWriter = XmlWriter.Create(fileName, settings)
                Dim cf = TryCast(obj, IConfigurationFile)
                If cf IsNot Nothing Then
                    writer.WriteStartDocument()
                    writer.WriteStartElement(ROOT)
                    If cf.ConfigurationInfo IsNot Nothing Then
                        Call New XmlSerializer(GetType(ConfigurationInfo)).Serialize(writer, cf.ConfigurationInfo)
                    End If
                    Call New XmlSerializer(obj.GetType()).Serialize(writer, obj)
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                Else
                    Call New XmlSerializer(obj.GetType()).Serialize(writer, obj)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Reads an object of the given type; throws when the file is missing or is not such an object.
        ''' </summary>
        Public Shared Function ReadFromFile(fileName As String, type As Type) As Object
            Using reader As XmlReader = XmlReader.Create(fileName, New XmlReaderSettings With {.IgnoreWhitespace = True, .IgnoreComments = True})
                reader.MoveToContent()
                If reader.LocalName <> ROOT Then
                    Return New XmlSerializer(type).Deserialize(reader)
                End If

                reader.ReadStartElement(ROOT)
                reader.MoveToContent()
                Dim ci As ConfigurationInfo = Nothing
                Dim ciSerializer As New XmlSerializer(GetType(ConfigurationInfo))
                If ciSerializer.CanDeserialize(reader) Then
                    ci = CType(ciSerializer.Deserialize(reader), ConfigurationInfo)
                    reader.MoveToContent()
                End If
                Dim obj As Object = New XmlSerializer(type).Deserialize(reader)
                Dim cf = TryCast(obj, IConfigurationFile)
                If cf IsNot Nothing AndAlso ci IsNot Nothing Then cf.SetConfigurationInfo(ci)
                Return obj
            End Using
        End Function

    End Class

End Namespace
