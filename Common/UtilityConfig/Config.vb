Namespace UtilityConfig

    ''' <summary>
    ''' Lists shown in the options of the programs.
    ''' </summary>
    Public NotInheritable Class Config

        Private Shared ReadOnly mDateTimeFormats As New List(Of String)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Fills the lists again (after a change of language or culture).
        ''' </summary>
        Public Shared Sub Load()
            SyncLock mDateTimeFormats
                mDateTimeFormats.Clear()
                Dim esempio As New DateTime(2025, 12, 31, 23, 59, 58, 123)
                For Each f As String() In Utility.DateTimeFormats.Formati
                    mDateTimeFormats.Add(esempio.ToString(f(2)))
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' The date and time formats, in the order of <see cref="Utility.DateTimeFormats.Index"/>,
        ''' each shown as an example date.
        ''' </summary>
        Public Shared ReadOnly Property DateTimeFormats As List(Of String)
            Get
                If mDateTimeFormats.Count = 0 Then Load()
                Return mDateTimeFormats
            End Get
        End Property

    End Class

End Namespace
