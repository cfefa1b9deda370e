Imports System.Configuration
Imports System.IO
Imports System.Net

Namespace Update

    ''' <summary>
    ''' Asks the maker's update service for the latest version of a product and tells the user.
    ''' The service's address is the appSettings value "Landador.UpdateUrl" ({0} = product code,
    ''' {1} = installed version); without it, a service on this machine is asked. The answer is the
    ''' latest version as plain text.
    ''' </summary>
    Public NotInheritable Class CheckUpdate

        Private Const URL_DEFAULT As String = "http://localhost:8088/landador/update?product={0}&version={1}"
        Private Const TIMEOUT_MS As Integer = 5000

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property UpdateUrl As String
            Get
                Dim url As String = ConfigurationManager.AppSettings("Landador.UpdateUrl")
                Return If(String.IsNullOrWhiteSpace(url), URL_DEFAULT, url)
            End Get
        End Property

        ''' <summary>
        ''' Shows the installed version and what the check got: a newer version, up to date, or the
        ''' service's failure.
        ''' </summary>
        Public Shared Sub ShowUpdateForm(productCode As Integer, owner As IWin32Window)
            Dim R = Risorse.TestiComuni.ResourceManager
            Dim c = Risorse.TestiComuni.Culture
            Dim attuale As String = Configurazione.App.VersioneConRevisione
            Dim testo As String = String.Format(R.GetString("UpdateVersioneAttuale", c), attuale) & vbCrLf & vbCrLf
            Dim icona As MessageBoxIcon = MessageBoxIcon.Information

            Try
                Dim ultima As String = chiediVersione(String.Format(UpdateUrl, productCode, Uri.EscapeDataString(attuale)))
                Dim vUltima As Version = Nothing
                If Version.TryParse(ultima, vUltima) AndAlso vUltima > New Version(attuale) Then
                    testo &= String.Format(R.GetString("UpdateDisponibile", c), ultima)
                Else
                    testo &= R.GetString("UpdateAggiornato", c)
                End If
            Catch ex As WebException
                testo &= String.Format(R.GetString("UpdateNessunaRisposta", c), ex.Message)
                icona = MessageBoxIcon.Warning
            Catch ex As UriFormatException
                testo &= String.Format(R.GetString("UpdateNessunaRisposta", c), ex.Message)
                icona = MessageBoxIcon.Warning
            End Try

            MessageBox.Show(owner, testo, R.GetString("UpdateTitolo", c) & " - " & Configurazione.App.Descrizione, MessageBoxButtons.OK, icona)
        End Sub

        Private Shared Function chiediVersione(url As String) As String
            Dim request = CType(WebRequest.Create(url), HttpWebRequest)
            request.Timeout = TIMEOUT_MS
            request.ReadWriteTimeout = TIMEOUT_MS
            Using response = request.GetResponse(),
                  reader As New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd().Trim()
            End Using
        End Function

    End Class

End Namespace
