Imports Landador.ModbusUI.Risorse

''' <summary>
''' Configuration of the Modbus UI: the definitions of areas and data types and the localized views.
''' </summary>
Public Class ModbusUIConfig

    Private Shared mConfig As ModbusUIConfig

    Private Sub New()
        Definition = DefinitionDS.Load()
        mConstLoc.Fill()
    End Sub

    Public Shared ReadOnly Property Config As ModbusUIConfig
        Get
            If mConfig Is Nothing Then mConfig = New ModbusUIConfig
            Return mConfig
        End Get
    End Property

    ''' <summary>Reads the localized texts again in the current UI culture.</summary>
    Public Shared Sub UpdateLanguage()
        Config.mConstLoc.Fill()
    End Sub

    Private ReadOnly mConstLoc As New ConstLocDS

    Public ReadOnly Property Definition As DefinitionDS

    ''' <summary>The views of ctlMemoryArea, in the order of ViewsEnum.</summary>
    Public ReadOnly Property Views As ConstLocDS.ViewsDataTable
        Get
            Return mConstLoc.Views
        End Get
    End Property

    ''' <summary>The data types of every area for that PLC type (0: the only one).</summary>
    Public Function TipoDatiFindByIDTipoPLC(idTipoPLC As Byte) As DefinitionDS.TipoDatiRow()
        Return Definition.TipoDati.Where(Function(r) r.IDTipoPLC = idTipoPLC).ToArray()
    End Function

    ''' <summary>The data types an area takes.</summary>
    Public Function TipoDatiFindByIDTipoPLCIDTipoArea(idTipoPLC As Byte, idArea As Integer) As DefinitionDS.TipoDatiRow()
        Return Definition.TipoDati.Where(Function(r) r.IDTipoPLC = idTipoPLC AndAlso r.IDArea = idArea).ToArray()
    End Function

End Class
