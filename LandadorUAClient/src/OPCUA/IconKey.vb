Namespace OPCUA

''' <summary>
''' The identifiers used for each subset of icons.
''' </summary>
Friend Enum IconKey
    ''' <summary>
    ''' Values are explicit, running 95 to 111 without gaps, not starting at zero.
    ''' </summary>
    OpcAttribute = 95
    OpcProperty = 96
    OpcVariable = 97
    OpcMethod = 98
    OpcObject = 99
    OpcOpenFolder = 100
    OpcClosedFolder = 101
    OpcObjectType = 102
    OpcView = 103
    OpcReference = 104
    OpcNumber = 105
    OpcString = 106
    OpcByteString = 107
    OpcStructure = 108
    OpcArray = 109
    OpcInputArgument = 110
    OpcOutputArgument = 111
End Enum

End Namespace
