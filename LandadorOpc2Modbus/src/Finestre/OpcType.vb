' Names three OPC kinds: DA, EA and UA.
Namespace Finestre
Public Enum OpcType
    DA
    EA
    UA
End Enum
End Namespace
