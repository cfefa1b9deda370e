Namespace OPC.AE
''' <summary>
''' The Filter Type indicates which information is
''' being filtered.
''' </summary>
<Flags()> Public Enum FilterType
    [Event] = 1
    Category = 2
    Severity = 4
    Area = 8
    Source = 16
    ''' <summary>
    ''' All is 31, the union of the five bits; extend it when a filter bit is added.
    ''' </summary>
    All = [Event] Or Category Or Severity Or Area Or Source
End Enum

End Namespace
