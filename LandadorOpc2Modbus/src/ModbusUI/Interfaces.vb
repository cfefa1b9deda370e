Namespace ModbusUI
''' <summary>
''' What the Modbus forms and controls need from the program hosting them.
''' </summary>
Public Interface IModbusSlaveApplication
    ''' <summary>True while the gateway runs: the slaves can't be edited then.</summary>
    ReadOnly Property DriverAvviato As Boolean
    ReadOnly Property HTMLHelp As Configurazione.HTMLHelp
    ReadOnly Property Logger As McLog.Log
    ''' <summary>The main form, whose tree holds the slave and memory area nodes.</summary>
    Property MainForm As IModbusSlaveForm
    ''' <summary>Set when a form changes the project.</summary>
    Property Modificato As Boolean
    ReadOnly Property Icon As Drawing.Icon
    ''' <summary>The project; the program's project object also has the Slaves collection.</summary>
    ReadOnly Property Project As IModbusSlaveProject
End Interface

''' <summary>
''' The main form of a program hosting Modbus slaves.
''' </summary>
Public Interface IModbusSlaveForm
    ReadOnly Property LogControl As McLog.ILogControl
    ''' <summary>The tree of slaves (NodoSlave) and their memory areas (NodoMemoryArea).</summary>
    Function GetTreeView() As TreeView
    ''' <summary>Shows the values of the slave's variables again after they changed.</summary>
    Sub VariablesUpdate(nodo As NodoSlave)
End Interface

''' <summary>
''' Header of a Modbus slave project file.
''' </summary>
Public Interface IModbusSlaveProject
    Property AppName As String
    Property Version As String
    Property [DateTime] As String
End Interface
End Namespace
