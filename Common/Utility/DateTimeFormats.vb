Namespace Utility

    ''' <summary>
    ''' A choice among the date and time formats of the programs, stored by its index.
    ''' </summary>
    Public Class DateTimeFormats

        ''' <summary>
        ''' Each format: date, time, date and time with milliseconds.
        ''' </summary>
        Friend Shared ReadOnly Formati As String()() = {
            New String() {"dd\/MM\/yyyy", "HH:mm:ss", "dd\/MM\/yyyy HH:mm:ss.fff"},
            New String() {"MM\/dd\/yyyy", "hh:mm:ss tt", "MM\/dd\/yyyy hh:mm:ss.fff tt"},
            New String() {"yyyy-MM-dd", "HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"},
            New String() {"dd.MM.yyyy", "HH:mm:ss", "dd.MM.yyyy HH:mm:ss.fff"}
        }

        Private mIndex As Integer

        ''' <summary>
        ''' Which format; a value out of range selects the first.
        ''' </summary>
        Public Property Index As Integer
            Get
                Return mIndex
            End Get
            Set(value As Integer)
                If value < 0 OrElse value >= Formati.Length Then value = 0
                mIndex = value
            End Set
        End Property

        Public ReadOnly Property [Date] As String
            Get
                Return Formati(mIndex)(0)
            End Get
        End Property

        Public ReadOnly Property Time As String
            Get
                Return Formati(mIndex)(1)
            End Get
        End Property

        Public ReadOnly Property DateTimeMs As String
            Get
                Return Formati(mIndex)(2)
            End Get
        End Property

    End Class

End Namespace
