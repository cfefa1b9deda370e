Imports Landador.OPC

Namespace Driver
Public Delegate Sub TagDelegate(ByVal item As IVariable, ByVal quality As Quality)
Public Delegate Sub TagWithTimestampDelegate(ByVal item As IVariable, ByVal quality As Quality, ByVal timestamp As Date)
Public Delegate Function AddDynamicItemDelegate(ByVal item As String) As IVariable
Public Delegate Sub RemoveDynamicItemDelegate(ByVal item As IVariable)

''' <summary>
''' Definisce il canale standard di connessione o trasferimento con il PLC.
''' </summary>
Public Interface IVariable
    ''' <summary>
    ''' Richiamata nella sub Scrivi quando la scrittura termina e il valore di Value è aggiornato.
    ''' </summary>
    ''' <remarks></remarks>
    Event Updated(ByVal sender As Object, ByVal e As EventArgs)
    Property Name() As String
    ReadOnly Property ItemID() As String
    Property Value() As Object
    Property Handle() As Integer
    ReadOnly Property TipoDatiToString() As String
    Property Subscribed() As Boolean
    Property Dynamic() As Boolean
    Property Description() As String
    Function WriteValue(ByRef newValue As Object) As Boolean
    ReadOnly Property IsWritable() As Boolean
End Interface


''' <summary>
''' Constante composte da combinazione di cifre della qualità endo driver. 
''' </summary><remarks></remarks>
Public Enum Quality As Short
    ''' <summary>
    ''' These follow OPC DA quality bits. Bits 6-7 hold the status (Bad 0, Uncertain 64, Good 192).
    ''' Bits 2-5 hold the substatus in steps of 4; for example, CommFailure 24 is 6 &lt;&lt; 2.
    ''' </summary>
    Bad = 0
    ConfigurationError = 4
    NotConnected = 8
    DeviceFailure = 12
    SensorFailure = 16
    LastKnownValue = 20
    CommFailure = 24
    OutOfService = 28
    Uncertain = 1 << 6
    Good = 3 << 6
End Enum
End Namespace
