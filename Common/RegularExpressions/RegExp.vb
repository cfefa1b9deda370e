Namespace RegularExpressions

    ''' <summary>
    ''' The input checks of the text boxes: for each kind, the regular expression and the message shown
    ''' when the text does not match.
    ''' </summary>
    Public NotInheritable Class RegExp

        Public Enum Patterns
            RegularString
            Alfanumerico
            Alphanumeric
            DescrizioneImpianto
            Intero
            PostiveInteger
            Node
            P_MachineName
            Parziale
        End Enum

        Private Const NOME As String = "^((\w{1,32}))$"
        Private Const IP_O_NOME As String = "^((((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9]))|(\\\\[a-zA-Z]\w*\\[a-zA-Z]\w*|[a-zA-Z]\w*))?$"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The regular expression of a kind of input.
        ''' </summary>
        Public Shared Function GetPattern(type As Patterns) As String
            Select Case type
                Case Patterns.Intero
                    Return "^((-?[0-9]+))$"
                Case Patterns.PostiveInteger
                    Return "^(([0-9]+))$"
                Case Patterns.Node, Patterns.P_MachineName
                    Return IP_O_NOME
                Case Patterns.Parziale
                    Return "^(.*)$"
                Case Else
                    Return NOME
            End Select
        End Function

        ''' <summary>
        ''' The message for a text that does not match, in the current UI language.
        ''' </summary>
        Public Shared Function GetErrorMessage(type As Patterns) As String
            Dim key As String
            Select Case type
                Case Patterns.Intero : key = "RegExIntero"
                Case Patterns.PostiveInteger : key = "RegExInteroPositivo"
                Case Patterns.Node, Patterns.P_MachineName : key = "RegExNodo"
                Case Patterns.Parziale : key = "RegExParziale"
                Case Else : key = "RegExAlfanumerico"
            End Select
            Return Risorse.TestiComuni.ResourceManager.GetString(key, Risorse.TestiComuni.Culture)
        End Function

    End Class

End Namespace
