Namespace OPC
''' <summary>
''' An enumeration of common Windows result codes
''' </summary>
Public Enum WinError
    ''' <summary>
    ''' Codes with the high bit set are failures and read as negative Integers; S_FALSE is still a
    ''' success.
    ''' </summary>
    S_OK = &H0
    S_FALSE = &H1
    E_NOTIMPL = &H80004001
    E_NOINTERFACE = &H80004002
    E_ABORT = &H80004004
    E_FAIL = &H80004005
    E_OUTOFMEMORY = &H8007000E
    E_INVALIDARG = &H80070057
End Enum
End Namespace
