Namespace OPC.AE
''' <summary> 
''' Event Types indicate whether the event is being used in an ordinary function,
''' a tracking function or a condition function.
''' </summary>
<Flags()> Public Enum EventType
    Simple = 1
    Tracking = 2
    Condition = 4
    ''' <summary>
    ''' All is 7, the union of the three bits; extend it when a new type bit is added.
    ''' </summary>
    All = Simple Or Tracking Or Condition
End Enum

End Namespace
