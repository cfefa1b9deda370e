Namespace Security

    ''' <summary>
    ''' Where a user is defined: in the program's own configuration or as a Windows account.
    ''' </summary>
    Public Enum SidType
        Internal
        User
    End Enum

End Namespace
