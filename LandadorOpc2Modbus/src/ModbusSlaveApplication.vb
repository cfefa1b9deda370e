' Adapts a LandadorApplication to the IModbusSlaveApplication interface so the Modbus UI library
' can reach it. Each member forwards to the wrapped application, except Icon, which comes from
' AssemblyVersion. The wrapped instance is fixed at construction, so every read reflects that
' application's current state.
Imports Landador.ModbusUI

''' <summary>
''' Implementazione di IModbusSlaveApplication per accedere a LandadorApplication tramite modbusUI.ModbusSlaveApplication
''' </summary>
Friend Class ModbusSlaveApplication
    Implements ModbusUI.IModbusSlaveApplication

    Private ReadOnly mLandadorApplication As LandadorApplication

    Public Sub New(landadorApplication As LandadorApplication)

        mLandadorApplication = landadorApplication
    End Sub

    Public ReadOnly Property DriverAvviato As Boolean Implements ModbusUI.IModbusSlaveApplication.DriverAvviato
        Get
            Return mLandadorApplication.DriverAvviato
        End Get
    End Property

    Public ReadOnly Property HTMLHelp As Configurazione.HTMLHelp Implements ModbusUI.IModbusSlaveApplication.HTMLHelp
        Get
            Return mLandadorApplication.HTMLHelp
        End Get
    End Property

    Public ReadOnly Property Logger As McLog.Log Implements ModbusUI.IModbusSlaveApplication.Logger
        Get
            Return mLandadorApplication.Logger
        End Get
    End Property

    ''' <summary>
    ''' Assigning MainForm has no effect; reads always return the application's FormMain.
    ''' </summary>
    Public Property MainForm As ModbusUI.IModbusSlaveForm Implements ModbusUI.IModbusSlaveApplication.MainForm
        Get
            Return mLandadorApplication.FormMain
        End Get
        Set(value As ModbusUI.IModbusSlaveForm)
        End Set
    End Property

    ''' <summary>
    ''' Writes go straight to the application's Modificato flag, so a change marked from the Modbus
    ''' UI is seen by the rest of the application.
    ''' </summary>
    Public Property Modificato As Boolean Implements ModbusUI.IModbusSlaveApplication.Modificato
        Get
            Return mLandadorApplication.Modificato
        End Get
        Set(value As Boolean)
            mLandadorApplication.Modificato = value
        End Set
    End Property

    Public ReadOnly Property Icon As Drawing.Icon Implements IModbusSlaveApplication.Icon
        Get
            Return AssemblyVersion.Icon
        End Get
    End Property

    ''' <summary>
    ''' Returns the application's Progetto itself, exposed through the project interface.
    ''' </summary>
    Public ReadOnly Property Project As ModbusUI.IModbusSlaveProject Implements ModbusUI.IModbusSlaveApplication.Project
        Get
            Return mLandadorApplication.Progetto
        End Get
    End Property

End Class
