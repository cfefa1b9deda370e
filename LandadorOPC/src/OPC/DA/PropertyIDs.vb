Namespace OPC.DA
    ''' <summary>
    '''Class with ID numbers of OPC Data Access defined properties. 
    '''</summary>
    Friend Class PropertyIDs
        '--------------------------------
        'Common properties

        ''' <summary>Datatype of the Item Value VT Type</summary>
        Public Const DATATYPE As Integer = 1
        ''' <summary>Current value (returned as VARIANT)</summary>
        Public Const VALUE As Integer = 2
        ''' <summary>Quality of the Item Value (OPC_QUALITY_... )</summary>
        Public Const QUALITY As Integer = 3
        ''' <summary>Timestamp of the Item Value in UTC (as VT_DATE)</summary>
        Public Const TIMESTAMP As Integer = 4
        ''' <summary>Access rights (OPC_READABLE and/or OPC_WRITEABLE)</summary>
        Public Const ACCESS_RIGHTS As Integer = 5
        ''' <summary>Server scan rate for the item (VT_R4)</summary>
        Public Const SCAN_RATE As Integer = 6
        ''' <summary>EU Type for the Item (OPC_NOENUM, OPC_ANALOG, or OPC_ENUMERATED)</summary>
        Public Const EU_TYPE As Integer = 7
        ''' <summary>None or high/low limits or enumerated strings (Depends on EU type)</summary>
        Public Const EU_INFO As Integer = 8

        '--------------------------------
        '3.0 specified common properties

        ''' <summary>EU Units of the item</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const EU_UNITS As Integer = 100
        ''' <summary>Item Description</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const DESCRIPTION As Integer = 101
        ''' <summary>High EU value if Analog</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const HIGH_EU As Integer = 102
        ''' <summary>Low EU value if Analog</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const LOW_EU As Integer = 103
        ''' <summary>High Instrument Range if Analog</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const HIGH_IR As Integer = 104
        ''' <summary>Low Instrument Range if Analog</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const LOW_IR As Integer = 105
        ''' <summary>Boolean TRUE label if Discrete</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const CLOSE_LABEL As Integer = 106
        ''' <summary>Boolean FALSE label if Discrete</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const OPEN_LABEL As Integer = 107
        ''' <summary>Time zone of the item (as Long)</summary>
        ''' <remarks>Offset from GMT in minutes</remarks>
        ''' <remarks>New in 3.0</remarks>
        Public Const TIMEZONE As Integer = 108

        '--------------------------------
        '3.0 specified event properties

        ''' <summary>Condition Status of the item</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const CONDITION_STATUS As Integer = 300
        ''' <summary>Quick Help information for the item</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const ALARM_QUICK_HELP As Integer = 301
        ''' <summary>Alarm areas of which the item is a member</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const ALARM_AREA_LIST As Integer = 302
        ''' <summary>Primary Alarm area of which the item is a member</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const PRIMARY_ALARM_AREA As Integer = 303
        ''' <summary>Condition logic combination</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const CONDITION_LOGIC As Integer = 304
        ''' <summary>Indicates which Limit was exceeded</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const LIMIT_EXCEEDED As Integer = 305
        ''' <summary>Condition system dead band of the value</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const DEADBAND As Integer = 306
        ''' <summary>High High Limit</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const HIHI_LIMIT As Integer = 307
        ''' <summary>High Limit</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const HI_LIMIT As Integer = 308
        ''' <summary>Low Limit</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const LO_LIMIT As Integer = 309
        ''' <summary>Low Low Limit</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const LOLO_LIMIT As Integer = 310
        ''' <summary>Change per second</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const CHANGE_RATE_LIMIT As Integer = 311
        ''' <summary>Captured setpoint or average used when the value deviation limit is triggered</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const DEVIATION_LIMIT As Integer = 312
        ''' <summary>Sound file to play</summary>
        ''' <remarks>New in 3.0</remarks>
        Public Const SOUND_FILE As Integer = 313
    End Class
End Namespace
