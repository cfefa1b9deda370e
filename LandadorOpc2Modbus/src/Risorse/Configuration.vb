' Loads the shared configuration first, then refreshes the Modbus UI language.
Namespace Risorse
Public Class Configuration

    Public Sub Load()
        Landador.UtilityConfig.Config.Load()

        Landador.ModbusUIConfig.UpdateLanguage()
    End Sub

End Class
End Namespace
