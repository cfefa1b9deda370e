Imports System.Environment
Imports Landador.Configurazione
Imports Landador.OPC

Module modMain

    Dim mOPCClientGUI As OPC.OPCClientGUI
    Public ReadOnly Property OPCClientGUI() As OPC.OPCClientGUI
        Get
            Return mOPCClientGUI
        End Get
    End Property

    Sub Main()
        Try
            Dim applicazione As My.MyApp = New My.MyApp()
            applicazione.Run(Environment.GetCommandLineArgs())
        Catch ex As Exception
            If mOPCClientGUI Is Nothing Then Throw
            OPCClientGUI.Logger.WriteException(ex.ToString(), True)
        End Try
    End Sub

    Public Sub Init()
        ' Must be set before OpenProject below, which goes through this instance.
        mOPCClientGUI = New OPC.OPCClientGUI(App.FileLog, App.FileImpostazioni)

        'Leggo se il progetto è già stato aperto da riga di comando
        If Environment.GetCommandLineArgs.Length > 1 Then
            Dim listArgs As New List(Of String)
            listArgs.AddRange(Environment.GetCommandLineArgs)
            ' Element 0 is the program path, so it is never part of the project path.
            listArgs.RemoveAt(0)

            'Facendo eventuale merge delle stringhe successive all'apertura del file
            'perchè c'era uno spazio nel percorso (se era tra virgolette)
            Dim strProj As String
            strProj = listArgs.Item(0)
            ' Rejoins the arguments with one space each, e.g. "C:\Dati" and "Mio.prj" give
            ' "C:\Dati Mio.prj"; repeated spaces collapse to one and every argument counts as
            ' path.
            For i As Integer = 1 To listArgs.Count - 1
                strProj &= " " & listArgs.Item(i)
            Next

            listArgs.Clear()

            mOPCClientGUI.OpenProject(strProj)
        End If
    End Sub

End Module
