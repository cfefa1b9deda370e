Namespace My

    ''' <summary>
    ''' The program's application class: modMain.Main runs it; it prepares OPCClientGUI through
    ''' modMain.Init and shows its main form.
    ''' </summary>
    Friend Class MyApp
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Public Sub New()
            MyBase.New(ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            modMain.Init()
            Me.MainForm = modMain.OPCClientGUI.FormMain
        End Sub

    End Class

End Namespace
