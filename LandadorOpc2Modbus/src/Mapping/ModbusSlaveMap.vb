Namespace Mapping
''' <summary>
''' The Modbus side of a mapping: a variable of a slave's memory area. A Modbus master's write to
''' the variable goes to the OPC side; a value from the OPC side is written into the variable's
''' registers.
''' </summary>
Public Class ModbusSlaveMap
    Inherits Map

    Private WithEvents mVariable As Modbus.Variable

    Public Sub New(variable As Modbus.Variable)
        mVariable = variable
    End Sub

    ''' <summary>Slave, memory area and variable names; empty while the variable has no area or slave.</summary>
    Public Overrides ReadOnly Property Parameters As List(Of String)
        Get
            Dim paras As New List(Of String)
            If mVariable IsNot Nothing AndAlso mVariable.MemoryArea IsNot Nothing AndAlso mVariable.MemoryArea.ModbusSlave IsNot Nothing Then
                paras.Add(mVariable.MemoryArea.ModbusSlave.Name)
                paras.Add(mVariable.MemoryArea.Name)
                paras.Add(mVariable.Name)
            End If
            Return paras
        End Get
    End Property

    Public Overrides ReadOnly Property ParametersToString As String
        Get
            Return String.Join("|", Parameters)
        End Get
    End Property

    ''' <summary>A master's write (Variable.Updated) is passed to the OPC side.</summary>
    Private Sub mVariable_Updated(sender As Object, e As EventArgs) Handles mVariable.Updated
        MappedVar?.Write(mVariable.Value)
    End Sub

    ''' <summary>Writes a value from the OPC side into the variable, converted to its data type.</summary>
    Public Overrides Sub Write(o As Object)
        If mVariable IsNot Nothing Then mVariable.Value = o
    End Sub

    ''' <summary>The registers always take a value from the OPC side.</summary>
    Public Overrides ReadOnly Property IsWritable As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        Return mVariable?.Value
    End Function

    Public Overrides Function GetValueToString() As String
        Return If(mVariable Is Nothing, String.Empty, mVariable.ValueToString)
    End Function

    ''' <summary>The registers hold the variable's value as it is, so it is always good.</summary>
    Public Overrides Function GetQuality() As Quality
        Return Quality.Good
    End Function

    ''' <summary>Also stops following the variable's writes.</summary>
    Public Overrides Sub Dispose()
        mVariable = Nothing
        MyBase.Dispose()
    End Sub

End Class
End Namespace
