Namespace Driver
''' <summary>
''' Definisce gli stati in cui può essere un driver. 
''' </summary><remarks></remarks>
Public Enum StatoEnum As UShort
    ''' <summary>
    ''' Disconnesso is 0, so a zero-initialized state reads as disconnected.
    ''' </summary>
    Disconnesso = 0
    Connesso = 1
    Errore = 2
    Indefinito = 3
    LastKnowValue = 4
End Enum
End Namespace
