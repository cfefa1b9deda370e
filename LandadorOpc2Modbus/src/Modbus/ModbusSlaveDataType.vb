Namespace Modbus
''' <summary>
''' Tipi dati delle variabili Modbus. The values are the IDs of ElencoTipoDati and TipoDati in
''' Definition.xml. An array type is its element type plus 100.
''' Registers per element: BOOL is one bit, INT and WORD 1, DINT, DWORD and REAL 2, LINT, ULINT
''' and QWORD 4 (QWORD holds the IEEE 754 bits of a Double, the OPC type mapped to it), and a
''' STRING two characters per register.
''' </summary>
Public Enum ModbusSlaveDataType
    NotSent = 0
    _BOOL = 1
    _INT = 2
    _WORD = 3
    _DINT = 4
    _DWORD = 5
    _REAL = 6
    _LINT = 7
    _ULINT = 8
    _QWORD = 9
    _STRING = 10
    _ARRAY_OF_BOOL = 101
    _ARRAY_OF_INT = 102
    _ARRAY_OF_WORD = 103
    _ARRAY_OF_DINT = 104
    _ARRAY_OF_DWORD = 105
    _ARRAY_OF_REAL = 106
    _ARRAY_OF_LINT = 107
    _ARRAY_OF_ULINT = 108
    _ARRAY_OF_QWORD = 109
    ''' <summary>A single bit: a coil or input, or one bit packed in a register.</summary>
    Bit = _BOOL
    MB_DT_BIT = _BOOL
    ArrayBit = _ARRAY_OF_BOOL
End Enum
End Namespace
