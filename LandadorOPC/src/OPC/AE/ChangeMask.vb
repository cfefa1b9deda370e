Namespace OPC.AE
''' <summary>
''' Provides information about which attributes have changed for
''' a specific event or condition.
''' </summary>
<Flags()> Public Enum ChangeMask
    ''' <summary>
    ''' Each member is a separate bit, so one event can report several changes combined with Or.
    ''' </summary>
    ActiveState = 1
    AcknowledgeState = 2
    EnableState = 4
    Quality = 8
    Severity = 16
    SubCondition = 32
    Message = 64
    Attribute = 128
End Enum

End Namespace
