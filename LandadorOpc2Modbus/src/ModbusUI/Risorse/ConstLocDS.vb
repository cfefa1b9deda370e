Namespace ModbusUI.Risorse
''' <summary>
''' Localized constants of the Modbus UI: the views of ctlMemoryArea, in the order of ViewsEnum.
''' </summary>
Public Class ConstLocDS

    Public ReadOnly Property Views As New ViewsDataTable

    ''' <summary>Fills the tables with the texts of the current UI culture.</summary>
    Friend Sub Fill()
        Views.Clear()
        Views.Add(New ViewsRow With {.ID = ViewsEnum.WithEngUnit, .Nome = TestiModbusUI.VistaValori})
        Views.Add(New ViewsRow With {.ID = ViewsEnum.Decimal, .Nome = TestiModbusUI.VistaDecimale})
        Views.Add(New ViewsRow With {.ID = ViewsEnum.Hexadecimal, .Nome = TestiModbusUI.VistaEsadecimale})
        Views.Add(New ViewsRow With {.ID = ViewsEnum.Binary, .Nome = TestiModbusUI.VistaBinario})
    End Sub

    Public Class ViewsRow
        Public Property ID As ViewsEnum
        Public Property Nome As String
    End Class

    Public Class ViewsDataTable
        Inherits List(Of ViewsRow)
    End Class

End Class
End Namespace
