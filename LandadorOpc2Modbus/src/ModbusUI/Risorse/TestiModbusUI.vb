Namespace ModbusUI.Risorse
''' <summary>
''' Texts of the Modbus UI (TestiModbusUI.resx, English in TestiModbusUI.en.resx).
''' </summary>
Friend Class TestiModbusUI

    Private Shared mResourceManager As Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager As Resources.ResourceManager
        Get
            If mResourceManager Is Nothing Then mResourceManager = New Resources.ResourceManager("Landador.ModbusUI.Risorse.TestiModbusUI", GetType(TestiModbusUI).Assembly)
            Return mResourceManager
        End Get
    End Property

    Private Shared Function text(name As String) As String
        Return ResourceManager.GetString(name)
    End Function

    ''' <summary>Looks up a localized string similar to Valori.</summary>
    Friend Shared ReadOnly Property VistaValori As String
        Get
            Return text("VistaValori")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Decimale.</summary>
    Friend Shared ReadOnly Property VistaDecimale As String
        Get
            Return text("VistaDecimale")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Esadecimale.</summary>
    Friend Shared ReadOnly Property VistaEsadecimale As String
        Get
            Return text("VistaEsadecimale")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Binario.</summary>
    Friend Shared ReadOnly Property VistaBinario As String
        Get
            Return text("VistaBinario")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Nome già usato da un altro slave.</summary>
    Friend Shared ReadOnly Property NomeEsistente As String
        Get
            Return text("NomeEsistente")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Lo slave ha già un'area di questo tipo.</summary>
    Friend Shared ReadOnly Property AreaEsistente As String
        Get
            Return text("AreaEsistente")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Le variabili dell'area ne richiedono almeno {0}.</summary>
    Friend Shared ReadOnly Property LunghezzaMinima As String
        Get
            Return text("LunghezzaMinima")
        End Get
    End Property

    ''' <summary>Looks up a localized string similar to Il tipo non si può cambiare finché l'area ha variabili.</summary>
    Friend Shared ReadOnly Property TipoConVariabili As String
        Get
            Return text("TipoConVariabili")
        End Get
    End Property

End Class
End Namespace
