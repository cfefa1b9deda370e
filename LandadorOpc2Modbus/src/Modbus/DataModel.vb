Namespace Modbus
''' <summary>
''' Tabelle del modello dati Modbus. Each value is also the ID of the area in the definitions
''' (Definition.xml, ElencoArea) and the digit of the classic address prefix (0x, 1x, 3x, 4x).
''' </summary>
Public Enum DataModel
    Coils = 0
    DiscreteInput = 1
    InputRegister = 3
    HoldingRegister = 4
End Enum
End Namespace
