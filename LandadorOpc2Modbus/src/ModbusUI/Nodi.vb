Imports Landador.Modbus

Namespace ModbusUI
''' <summary>
''' Node of a Modbus slave in the main form's tree; its child nodes are the slave's memory areas
''' (NodoMemoryArea).
''' </summary>
Public Class NodoSlave
    Inherits TreeNode

    Public Sub New(form As IModbusSlaveForm, slave As ModbusSlave)
        MyBase.New(slave.Name)
        Me.Slave = slave
        mForm = form
        AddHandler slave.ValuesChanged, AddressOf slave_ValuesChanged
    End Sub

    Private ReadOnly mForm As IModbusSlaveForm

    ''' <summary>Values change on the driver's threads: the form shows them on its own thread.</summary>
    Private Sub slave_ValuesChanged(sender As Object, e As EventArgs)
        Dim tv As TreeView = TreeView
        If mForm Is Nothing OrElse tv Is Nothing OrElse Not tv.IsHandleCreated Then Return
        tv.BeginInvoke(New Action(Of NodoSlave)(AddressOf mForm.VariablesUpdate), Me)
    End Sub

    Public ReadOnly Property Slave As ModbusSlave

    ''' <summary>The program's log, for the slave nodes added by frmConnessioni too.</summary>
    Public Property Logger As McLog.Log

    ''' <summary>Shows the slave's name again after it changed.</summary>
    Friend Sub UpdateText()
        Text = Slave.Name
    End Sub
End Class

''' <summary>
''' Node of a slave's memory area, shown by the name of its area type.
''' </summary>
Public Class NodoMemoryArea
    Inherits TreeNode

    Public Sub New(area As MemoryArea)
        MemoryArea = area
        UpdateText()
    End Sub

    Public ReadOnly Property MemoryArea As MemoryArea

    ''' <summary>Shows the area's type again after it changed, e.g. "Holding Registers".</summary>
    Friend Sub UpdateText()
        Dim row = ModbusUIConfig.Config.Definition.ElencoArea.FindByID(MemoryArea.Type)
        Text = If(row Is Nothing, MemoryArea.Name, row.Nome)
    End Sub
End Class
End Namespace
