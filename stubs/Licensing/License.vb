' Stand-in for the maker's licence system (software or hardware licence key, licensed number of points),
' which can't be had. There is no key and no way to verify one, so every check refuses: the program runs
' in simulation mode and each refusal is reported through Refused.
Namespace Landador.Licensing

    ''' <summary>
    ''' The licence of a program. The key is looked for in the file given to the constructor; whatever
    ''' is found there, the licence is not valid.
    ''' </summary>
    Public Class License

        Private ReadOnly mKeyFile As String
        Private ReadOnly mPoints As Func(Of Integer)
        Private ReadOnly mIsSoftwareLicense As Boolean
        Private ReadOnly mIsHardwareLicense As Boolean
        Private mMessage As String = String.Empty
        Private mControlActive As Boolean

        ''' <summary>Raised on each refusal; Message tells why.</summary>
        Public Event Refused As EventHandler

        ''' <param name="keyFile">File where the licence key would be.</param>
        ''' <param name="points">Counts the points (variables) the program uses now.</param>
        Public Sub New(keyFile As String, points As Func(Of Integer), isSoftwareLicense As Boolean, isHardwareLicense As Boolean)
            mKeyFile = keyFile
            mPoints = points
            mIsSoftwareLicense = isSoftwareLicense
            mIsHardwareLicense = isHardwareLicense
        End Sub

        ''' <summary>Always False: no licence can be validated.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Why the last check refused the licence.</summary>
        Public ReadOnly Property Message As String
            Get
                Return mMessage
            End Get
        End Property

        ''' <summary>True between LicenseControl(True) and LicenseControl(False).</summary>
        Public ReadOnly Property ControlActive As Boolean
            Get
                Return mControlActive
            End Get
        End Property

        ''' <summary>
        ''' Checks the licence now and reports the refusal. Returns False.
        ''' </summary>
        Public Function Check() As Boolean
            mMessage = refusal()
            RaiseEvent Refused(Me, EventArgs.Empty)
            Return False
        End Function

        ''' <summary>
        ''' Starts (True) or ends (False) the licence control of a running program; starting checks the
        ''' licence.
        ''' </summary>
        Public Sub LicenseControl(start As Boolean)
            mControlActive = start
            If start Then Check()
        End Sub

        ''' <summary>
        ''' Looks for the key away from the caller's thread, then reports the refusal on the caller's
        ''' context. The result is False.
        ''' </summary>
        Public Async Function CheckIfLicenseIsValid() As Task(Of Boolean)
            mMessage = Await Task.Run(Function() refusal())
            RaiseEvent Refused(Me, EventArgs.Empty)
            Return False
        End Function

        ''' <summary>Shows the licence form: the licence is not valid, and why.</summary>
        Public Sub ShowLicenceForm(owner As IWin32Window)
            Check()
            Using f As New frmLicense(mMessage)
                f.ShowDialog(owner)
            End Using
        End Sub

        Private Function refusal() As String
            Dim kind As String = If(mIsHardwareLicense, If(mIsSoftwareLicense, "software/hardware", "hardware"), "software")
            Dim used As Integer = If(mPoints Is Nothing, 0, mPoints())
            Dim it As Boolean = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it"
            Dim why As String
            If String.IsNullOrEmpty(mKeyFile) OrElse Not IO.File.Exists(mKeyFile) Then
                why = If(it, "Nessuna chiave di licenza " & kind & " trovata", "No " & kind & " licence key found") & " (" & mKeyFile & ")"
            Else
                why = If(it, "La chiave di licenza in " & mKeyFile & " non è valida", "The licence key in " & mKeyFile & " is not valid")
            End If
            If it Then
                Return "Licenza non valida: " & why & ". Punti usati " & used & ", punti in licenza 0. Modalità simulazione."
            End If
            Return "Licence not valid: " & why & ". Points used " & used & ", points licensed 0. Simulation mode."
        End Function

    End Class

End Namespace
