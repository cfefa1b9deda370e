Imports Landador.OPCUA


Module modMain
	''' <summary>
	''' Holds the client instance, set either by the install/uninstall branch of Main or by Init,
	''' and Nothing until then.
	''' </summary>
	Private mClientInstance As ClientInstance = Nothing

	Friend ReadOnly Property ClientInstance As ClientInstance
		Get
			Return mClientInstance
		End Get
	End Property

	''' <summary>
	''' An administrator passing -I or -U as the first argument gets install or uninstall instead of
	''' the UI.
	''' </summary>
	Sub Main()
		If isIntallUninstall() Then
			' The Boolean is True for -I and False for -U, and the UI never starts on this path.
			mClientInstance = New ClientInstance(Environment.GetCommandLineArgs()(1).ToUpper = "-I", Configurazione.App.FileLog, Configurazione.App.FileImpostazioni)
		Else
			Try
				System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
				Dim MyApp As New My.MyApp
				MyApp.Run(Environment.GetCommandLineArgs())
			Catch ex As Exception
				' mClientInstance can still be Nothing if the failure came before Init.
				If mClientInstance IsNot Nothing AndAlso mClientInstance.Logger IsNot Nothing Then mClientInstance.Logger.WriteException(ex.ToString, True)
				MsgBox(ex.ToString)
			End Try
		End If
	End Sub 'Main


	''' <summary>
	''' Replaces any existing client instance, then opens a project when arguments follow the
	''' executable.
	''' </summary>
	Public Sub Init()
		Utils.Debug.DebugEnabled = False
		mClientInstance = New ClientInstance(Configurazione.App.FileLog, Configurazione.App.FileImpostazioni, False)

		Dim lStr As New List(Of String)
		lStr.AddRange(Environment.GetCommandLineArgs())
		If lStr.Count > 1 Then
			lStr.RemoveAt(0)
			Dim lNomeFile As String = lStr(0)
			' Rejoins arguments split at spaces into one file name, so "app.exe My Project.prj"
			' opens "My Project.prj".
			For i As Integer = 1 To lStr.Count - 1
				lNomeFile &= " " & lStr(i)
			Next i
			mClientInstance.OpenProject(lNomeFile)
		End If
		lStr.Clear()
	End Sub

	Private Function isIntallUninstall() As Boolean
		Dim cArgs As String() = Environment.GetCommandLineArgs()
		' Checking the length first means cArgs(1) is read only when it exists, and the flag match
		' ignores case.
		Return cArgs.Length >= 2 AndAlso
					Utils.UserUtils.IsAdministrator() AndAlso
					(cArgs(1).ToUpper = "-I" OrElse cArgs(1).ToUpper = "-U")
	End Function

End Module
