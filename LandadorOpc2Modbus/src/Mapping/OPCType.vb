' The Mapping namespace's enumeration of three OPC kinds: DA, AE and UA.
Namespace Mapping
Public Enum OpcType
    DA
    AE
    UA
End Enum
End Namespace
