' Edits one Modbus slave variable of a memory area together with its mapping to an OPC source,
' which is an AE condition, a DA item or a UA item. On load the form fills three cascades of combo
' boxes: server, group, item for DA; server, subscription, condition, subcondition for AE;
' session, subscription, item for UA. Each handler rebinds the next list and calls the next
' handler itself, ending in getDatatype, which derives the OPC type and, through
' setTipoDatoModbus, the Modbus data type. modifica records the dirty flag and validity, which is
' a non-empty Modbus type label, and these gate applica, duplication and scrolling. applica
' replaces the variable's entry in the project's Mappings and DictionaryVars and refreshes the
' main grids.
Imports Landador.Risorse
Imports System.ComponentModel
Imports Landador.Modbus

Imports Landador.OPC.DA
Imports Landador.OPC
Imports Landador.OPC.AE
Imports System.Runtime.InteropServices
Imports Landador.Mapping
Imports Landador.ModbusUI.Risorse
Imports Landador.OPCUA
Imports Opc.Ua
Imports System.Reflection
Imports Landador.OPCUA.Utility
Imports Landador.Controlli
Imports Landador.Extensions

Namespace Finestre
''' <summary>
''' The AE, DA and UA group boxes share one position, and only the one matching mOpcType is visible.
''' </summary>
Friend Class frmVariabili
  Private mLandadorApplication As LandadorApplication
  Private mMemoryArea As MemoryArea
  Private mMapping As Mapping.Mapping
  Private mOpcType As OpcType
  ''' <summary>
  ''' Variable being edited; Nothing for a new variable until applica creates it.
  ''' </summary>
  Private mVariabile As Variable
  Private mOPCItem As OPCItem
  Private mCondition As Condition

  Private mOPCItemUA As ItemUA
  Private mProperty1 As PropertyInfo
  Private mProperty2 As PropertyInfo
  ''' <summary>
  ''' True while the edited variable is not yet in the memory area; applica clears it after adding
  ''' the variable.
  ''' </summary>
  Private mNuova As Boolean

  ''' <summary>
  ''' Memory area type id, used with PLC type 0 to look up the allowed data types.
  ''' </summary>
  Private mArea As Integer
  ''' <summary>
  ''' Definition row for the chosen data type, this area and PLC type 0; it supplies the address
  ''' range and the Bit flag read by checkBit.
  ''' </summary>
  Private mTipoDato As DefinitionDS.TipoDatiRow
  ''' <summary>
  ''' Updated only when the derived type is present in mTabellaTipoDati.
  ''' </summary>
  Private mTipoDatoModbus As Modbus.ModbusSlaveDataType
  Private ValAmmessi As String = TestiCommon.ValoriAmmessi

  ''' <summary>
  ''' Dirty flag; set by modifica.
  ''' </summary>
  Private mModificato As Boolean
  ''' <summary>
  ''' Validity computed by modifica; OK, scrolling and PageUp/PageDown act only while it is True.
  ''' </summary>
  Private mIsOK As Boolean
  Private mEP As New ErrorProvider
  ''' <summary>
  ''' Last of the address and bit controls the user left; doScroll puts the focus back there when a
  ''' button had it.
  ''' </summary>
  Private mControlloPrec As Control
  ''' <summary>
  ''' Filtered DA items of the selected group, bound through bsOPCItem.
  ''' </summary>
  Private mOPCItems As New List(Of OPCItem)
  ''' <summary>
  ''' Filtered UA items of the selected subscription, bound through bsItemUA.
  ''' </summary>
  Private mOPCItemsUA As New List(Of ItemUA)
  ''' <summary>
  ''' Properties of a UA extension object body that have a data member name, bound through
  ''' bsPropertyInfo1.
  ''' </summary>
  Private mProperties1 As New List(Of PropertyInfo)
  Private mProperties2 As New List(Of PropertyInfo)
  Private mIsInitialized As Boolean
  ''' <summary>
  ''' Area ids and names for PLC type 0, one row per area, filled on load.
  ''' </summary>
  Private mTabellaTipi As New Risorse.TabDS.ID_NomeDataTable
  ''' <summary>
  ''' Data types allowed for this area; it filters the DA and UA item lists and decides whether a
  ''' derived type is valid.
  ''' </summary>
  Private mTabellaTipoDati As New Risorse.TabDS.ID_NomeDataTable

  ''' <summary>
  ''' For an existing variable, the OPC kind comes from the runtime type of its mapping's Map1: AE
  ''' map, DA map, otherwise UA. In that case tipoOpc is ignored. For Nothing, the form starts on a
  ''' new variable of kind tipoOpc.
  ''' </summary>
  Public Sub New(ByVal ma As LandadorApplication, ByVal areaMemoria As Modbus.MemoryArea, ByVal var As Variable, ByVal tipoOpc As OpcType)
    ' Chiamata richiesta da Progettazione Windows Form.
    InitializeComponent()
    ' The designer's OleDb commands are unused; on Mono their Dispose throws, so a finalizer would end the program.
    GC.SuppressFinalize(OleDbCommand1) : GC.SuppressFinalize(OleDbCommand2)
    ' controlChanged calls modifica only once this flag is set.
    mIsInitialized = True
    mLandadorApplication = ma
    mMemoryArea = areaMemoria
    mVariabile = var

    If var IsNot Nothing Then
      mMapping = mLandadorApplication.Progetto.DictionaryVars(var)
      If TypeOf mMapping.Map1 Is OpcAeMap Then
        mOpcType = OpcType.EA
      ElseIf TypeOf mMapping.Map1 Is OpcDaMap Then
        mOpcType = OpcType.DA
      Else
        mOpcType = OpcType.UA
      End If
    Else
      mMapping = Nothing
      mOpcType = tipoOpc
    End If

    mNuova = (var Is Nothing)

    posizionaFinestra()
  End Sub

  ''' <summary>
  ''' Opens the form on a new variable of the given OPC kind.
  ''' </summary>
  Public Sub New(ByVal ma As LandadorApplication, ByVal areaMemoria As Modbus.MemoryArea, ByVal tipoOpc As OpcType)
    Me.New(ma, areaMemoria, Nothing, tipoOpc)
  End Sub


  ''' <summary>
  ''' Shared by all instances; -1 means no window has been closed yet.
  ''' </summary>
  Private Shared mLeft As Integer = -1
  Private Shared mTop As Integer = -1

  ''' <summary>
  ''' Restores the position frm_Closing saved; otherwise the designer's start position applies.
  ''' </summary>
  Private Sub posizionaFinestra()
    ' se left e top sono diversi da -1 allora mantengo la posizione determinata dall'ultima chiusura della finestra
    If mLeft <> -1 OrElse mTop <> -1 Then
      Me.StartPosition = FormStartPosition.Manual
      Me.Left = mLeft
      Me.Top = mTop
    End If
  End Sub

  ''' <summary>
  ''' The help topic is chosen by the form's Tag.
  ''' </summary>
  Private Sub NavigationBar_ButtonHelpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonHelpClick
    mLandadorApplication.HTMLHelp.VisualizzaTopic(Tag.ToString, Nothing)
  End Sub

  ''' <summary>
  ''' Saves only when dirty and valid; either way the form closes with DialogResult OK.
  ''' </summary>
  Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
    If mModificato AndAlso mIsOK Then applica()
    DialogResult = Windows.Forms.DialogResult.OK
    Close()
  End Sub

  ''' <summary>
  ''' Calls applica directly, without checking mModificato or mIsOK here.
  ''' </summary>
  Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
    applica()
  End Sub

  ''' <summary>
  ''' With the driver running, delegates to applicaDriverAvviato. Otherwise a new variable is
  ''' created with a generated name and added to the area; an existing one has its old mapping
  ''' unregistered and disposed before its fields are updated. Both paths then build a new Mapping
  ''' pairing the OPC-side map with a ModbusSlaveMap and register it in both project collections.
  ''' </summary>
  Private Sub applica()
    If mLandadorApplication.DriverAvviato Then
      applicaDriverAvviato()
    Else
      If mNuova Then
        mVariabile = New Variable
        With mVariabile
          .Name = SharedFunctions.GetVarName(mMemoryArea)
          ' Decimal.ToUInt16 throws OverflowException for values outside 0 to 65535.
          .AddressBase1 = Decimal.ToUInt16(txtIndirizzo.Value)
          .DataType = mTipoDatoModbus
          .Length = txtLength.IntegerValue()

          ' Non-register areas store -1; register areas store the combo index, which is -1 when
          ' checkBit cleared the bit combo.
          If mMemoryArea.IsRegisterArea Then .Bit = cmbBit.SelectedIndex Else .Bit = -1
        End With
        mMemoryArea.Variables.Add(mVariabile)
        ' Later applies take the update branch.
        mNuova = False
      Else
        ' The old mapping leaves both collections here so the same variable can be registered
        ' again with its new mapping below.
        mLandadorApplication.Progetto.Mappings.Remove(mMapping)
        mMapping.Dispose()

        mLandadorApplication.Progetto.DictionaryVars.Remove(mVariabile)

        With mVariabile
          .AddressBase1 = Decimal.ToUInt16(txtIndirizzo.Value)
          .DataType = mTipoDatoModbus
          .Length = txtLength.IntegerValue()
          If mMemoryArea.IsRegisterArea Then .Bit = cmbBit.SelectedIndex Else .Bit = -1
        End With
      End If

      If mOpcType = OpcType.EA Then
        ' AE side: the selected subscription, mCondition and the property index cast to
        ' ConnectedProperties.
        mMapping = New Mapping.Mapping(New OpcAeMap(CType(cmbSuscription.SelectedItem, Subscription), mCondition, CType(cmbProperty.SelectedIndex, ConnectedProperties)), New ModbusSlaveMap(mVariabile))
      ElseIf mOpcType = OpcType.DA Then
        mMapping = New Mapping.Mapping(New OpcDaMap(mOPCItem, CType(cmbProperty.SelectedIndex, ConnectedProperties)), New ModbusSlaveMap(mVariabile))
      Else
        mMapping = New Mapping.Mapping(New OpcUaMap(mOPCItemUA, CType(cmbProperty.SelectedIndex, ConnectedProperties)), New ModbusSlaveMap(mVariabile))
      End If
      mLandadorApplication.Progetto.Mappings.Add(mMapping)
      mLandadorApplication.Progetto.DictionaryVars.Add(mVariabile, mMapping)
    End If

    ' Marks the form clean; modifica also refreshes the navigation buttons.
    modifica(False)
    mLandadorApplication.Modificato = True
    mLandadorApplication.FormMain.AggiornaGrids(True)
  End Sub

  ''' <summary>
  ''' Sets the Enter and Escape buttons, the length tooltip, the scroll callback, and shows only the
  ''' group box of the current OPC kind.
  ''' </summary>
  Private Sub init()
    AcceptButton = NavigationBar.btnOK
    CancelButton = NavigationBar.btnCancel

    TT.SetToolTip(txtLength, ValAmmessi)
    ' The range 1 to 120 is only shown in the tooltip.
    txtLength.AddMinMaxToToolTip(TT, 1, 120)

    NavigationBar.PerformScroll = AddressOf performScroll

    gbOPCCondition.Location = gbOPCItem.Location
    gbOPCItemUA.Location = gbOPCItem.Location
    gbOPCItemUA.Size = gbOPCItem.Size
    gbOPCItem.Visible = mOpcType = OpcType.DA
    gbOPCCondition.Visible = mOpcType = OpcType.EA
    gbOPCItemUA.Visible = mOpcType = OpcType.UA
  End Sub

  ''' <summary>
  ''' Copies the owner's back colour when it is not the system default. Owner must be set, because
  ''' Owner.BackColor is read unconditionally.
  ''' </summary>
  Private Sub rendering()
    Dim fc, clr1, clr2 As Color
    If Not Owner.BackColor = SystemColors.Control Then
      fc = Owner.BackColor
      clr1 = Landador.Controlli.Drawing.Colors.DarkColor(fc, 15)
      clr2 = Landador.Controlli.Drawing.Colors.DarkColor(fc, 30)
      BackColor = fc
    End If
  End Sub

  ''' <summary>
  ''' Order matters: mArea and mTabellaTipoDati must be ready before the cascades run, because the
  ''' item filters and getDatatype read them. The explicit handler calls make each chain run even
  ''' when setting SelectedIndex does not change it, e.g. -1 on an empty list.
  ''' </summary>
  Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.Icon = AssemblyVersion.Icon

    init()
    rendering()

    Dim a As DefinitionDS.TipoDatiRow()

    ' Only data types for PLC type 0 are considered.
    a = ModbusUIConfig.Config.TipoDatiFindByIDTipoPLC(CByte(0))
    For Each td As DefinitionDS.TipoDatiRow In a
      ' Keeps one row per area id.
      Dim re As Risorse.TabDS.ID_NomeRow = mTabellaTipi.FindByID(td.IDArea)
      If re Is Nothing Then
        mTabellaTipi.AddID_NomeRow(td.IDArea, td.ElencoAreaRow.Nome)
      End If
    Next

    ' Must precede getTipiDati, which reads mArea.
    mArea = mMemoryArea.Type
    lblArea.Text = ModbusUIConfig.Config.Definition.ElencoArea.FindByID(mMemoryArea.Type).Nome
    getTipiDati()

    ' Items are added in enum order, so cmbProperty.SelectedIndex is later cast directly to
    ' ConnectedProperties. This holds only while the enum values run 0, 1, 2 and so on.
    For Each p As ConnectedProperties In System.Enum.GetValues(GetType(ConnectedProperties))
      cmbProperty.Items.Add(p.ToString)
    Next

    ' Non-register areas always use the first property and show the OPC type VT_BOOL.
    If Not mMemoryArea.IsRegisterArea Then
      cmbProperty.SelectedIndex = 0
      cmbProperty.Enabled = False
      lblTipoDatoOPC.Text = UtilityOPC.VarEnumToString(VarEnum.VT_BOOL)
    End If

    bsOPCServerAE.DataSource = (mLandadorApplication.Progetto.ServersAE)

    If mLandadorApplication.Progetto.ServersAE.Count = 0 Then
      cmbOPCServerAE.SelectedIndex = -1
    Else
      cmbOPCServerAE.SelectedIndex = 0
    End If
    cmbOPCServerAE_SelectedIndexChanged(Nothing, Nothing)

    bsOPCItem.DataSource = mOPCItems

    bsOPCServerDA.DataSource = mLandadorApplication.Progetto.ServersDA
    If mLandadorApplication.Progetto.ServersDA.Count = 0 Then
      cmbOPCServer.SelectedIndex = -1
    Else
      cmbOPCServer.SelectedIndex = 0
    End If
    cmbOPCServer_SelectedIndexChanged(Nothing, Nothing)

    bsItemUA.DataSource = mOPCItemsUA
    bsPropertyInfo1.DataSource = mProperties1
    With mLandadorApplication.Progetto.ProjectUA
      bsSessionUA.DataSource = .Sessions
      If .Sessions.Count = 0 Then
        cmbSessionUA.SelectedIndex = -1
      Else
        cmbSessionUA.SelectedIndex = 0
      End If
      cmbSessionUA_SelectedIndexChanged(Nothing, Nothing)
    End With

    ' With the driver running, the address, bit, DA selection and duplicate button are disabled;
    ' the AE and UA combos stay enabled.
    If mLandadorApplication.DriverAvviato Then
      txtIndirizzo.Enabled = False
      cmbBit.Enabled = False
      cmbOPCServer.Enabled = False
      cmbOPCGroup.Enabled = False
      cmbOPCItem.Enabled = False
      btnDuplica.Enabled = False
    End If

    ' A new variable gets defaults; an existing one is copied into the controls.
    If mNuova Then
      cancella()
    Else
      toFrm()
    End If
    cmbOPCServer.Select()
  End Sub
  ''' <summary>
  ''' Rebuilds mOPCItems from the group, keeping items whose data type maps into mTabellaTipoDati,
  ''' then selects the first item and runs the item handler.
  ''' </summary>
  Private Sub getOPCItems(ByVal group As OPCGroup)
    mOPCItems.Clear()
    Dim varType As VarEnum
    If group IsNot Nothing Then
      For Each item As OPCItem In group.Items
        ' A requested type equal to Nothing (VT_EMPTY, 0) means none was requested, so the
        ' server's canonical type is used.
        If item.RequestedDataType = Nothing Then
          varType = item.CanonicalDataType
        Else
          varType = item.RequestedDataType
        End If
        If mTabellaTipoDati.FindByID(SharedFunctions.VarEnumToDatatype(varType)) IsNot Nothing Then
          mOPCItems.Add(item)
        End If
      Next
    End If

    ' ResetBindings is needed because a List(Of T) raises no change notifications to the binding
    ' source.
    bsOPCItem.ResetBindings(False)
    If mOPCItems.Count = 0 Then
      cmbOPCItem.SelectedIndex = -1
    Else
      cmbOPCItem.SelectedIndex = 0
    End If
    cmbOPCItem_SelectedIndexChanged(Nothing, Nothing)
  End Sub


  ''' <summary>
  ''' Binds the server's groups, selects the first and loads its items directly; with no server or
  ''' no groups the item list is emptied.
  ''' </summary>
  Private Sub cmbOPCServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOPCServer.SelectedIndexChanged
    If cmbOPCServer.SelectedIndex = -1 Then
      bsOPCGroup.DataSource = Nothing
      getOPCItems(Nothing)
    Else
      With CType(cmbOPCServer.SelectedItem, OPCServerDA)
        bsOPCGroup.DataSource = .Groups
        If .Groups.Count = 0 Then
          cmbOPCGroup.SelectedIndex = -1
          getOPCItems(Nothing)
        Else
          cmbOPCGroup.SelectedIndex = 0
          getOPCItems(.Groups(0))
        End If
      End With
    End If
  End Sub
  ''' <summary>
  ''' Binds the AE server's subscriptions and always runs the subscription handler, so the condition
  ''' list follows.
  ''' </summary>
  Private Sub cmbOPCServerAE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOPCServerAE.SelectedIndexChanged
    If cmbOPCServerAE.SelectedIndex = -1 Then
      bsSubscription.DataSource = Nothing
      cmbSuscription.SelectedIndex = -1
      cmbSuscription_SelectedIndexChanged(Nothing, Nothing)
    Else
      With CType(cmbOPCServerAE.SelectedItem, OPCServerAE)
        bsSubscription.DataSource = (.Subscriptions)
        If .Subscriptions.Count = 0 Then
          cmbSuscription.SelectedIndex = -1
        Else
          cmbSuscription.SelectedIndex = 0
        End If
        cmbSuscription_SelectedIndexChanged(Nothing, Nothing)
      End With
    End If
  End Sub

  ''' <summary>
  ''' Reloads the filtered items for the chosen group, or none when nothing is selected.
  ''' </summary>
  Private Sub cmbOPCGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOPCGroup.SelectedIndexChanged
    getOPCItems(CType(cmbOPCGroup.SelectedItem, OPCGroup))
  End Sub

  ''' <summary>
  ''' In register areas the first DA item selected also defaults the property to index 0, so
  ''' getDatatype has a property to convert.
  ''' </summary>
  Private Sub cmbOPCItem_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOPCItem.SelectedIndexChanged
    If cmbOPCItem.SelectedIndex = -1 Then
      mOPCItem = Nothing
    Else
      mOPCItem = CType(cmbOPCItem.SelectedItem, OPCItem)
    End If
    If mMemoryArea.IsRegisterArea AndAlso cmbProperty.SelectedIndex = -1 AndAlso mOpcType = Finestre.OpcType.DA Then
      cmbProperty.SelectedIndex = 0
    End If
    getDatatype()
  End Sub

  ''' <summary>
  ''' Binds the subscription's conditions and runs the condition handler, clearing everything below
  ''' when there is no subscription.
  ''' </summary>
  Private Sub cmbSuscription_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSuscription.SelectedIndexChanged
    If cmbSuscription.SelectedIndex = -1 Then
      bsCondition.DataSource = Nothing
      cmbCondition.SelectedIndex = -1
      cmbCondition_SelectedIndexChanged(Nothing, Nothing)
    Else
      With CType(cmbSuscription.SelectedItem, Subscription)
        bsCondition.DataSource = .Conditions
        If .Conditions.Count = 0 Then
          cmbCondition.SelectedIndex = -1
        Else
          cmbCondition.SelectedIndex = 0
        End If
        cmbCondition_SelectedIndexChanged(Nothing, Nothing)
      End With
    End If
  End Sub

  ''' <summary>
  ''' A selected condition takes its subcondition list from the first condition of its category, so
  ''' the category must hold at least one condition.
  ''' </summary>
  Private Sub cmbCondition_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCondition.SelectedIndexChanged
    If cmbOPCItem.SelectedIndex = -1 Then
      mOPCItem = Nothing
    Else
      mOPCItem = CType(cmbOPCItem.SelectedItem, OPCItem)
    End If
    If cmbCondition.SelectedIndex = -1 Then
      mCondition = Nothing
      lblTipoDato.Text = String.Empty
      bsSubconditionName.DataSource = Nothing
      cmbSubcondition.SelectedIndex = -1
      cmbSubcondition_SelectedIndexChanged(Nothing, Nothing)
    Else
      mCondition = CType(cmbCondition.SelectedItem, Condition)
      Dim subConditions As List(Of SubconditionName) = mCondition.Category.Conditions(0).SubConditions
      bsSubconditionName.DataSource = subConditions
      If subConditions.Count = 0 Then
        cmbSubcondition.SelectedIndex = -1
      Else
        cmbSubcondition.SelectedIndex = 0
      End If
      cmbSubcondition_SelectedIndexChanged(Nothing, Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Defaults the AE property to index 0 in register areas, then derives the data types.
  ''' </summary>
  Private Sub cmbSubcondition_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSubcondition.SelectedIndexChanged
    If mMemoryArea.IsRegisterArea AndAlso cmbProperty.SelectedIndex = -1 AndAlso mOpcType = OpcType.EA Then
      cmbProperty.SelectedIndex = 0
    End If
    getDatatype()
  End Sub

  ''' <summary>
  ''' Keeps the subscription's UA items whose current value's built-in type maps into
  ''' mTabellaTipoDati, then selects the first and runs the item handler.
  ''' </summary>
  Private Sub getOPCItemsUA(ByVal sottoscrizione As SubscriptionUA)
    mOPCItemsUA.Clear()

    Dim datatype As Integer
    If sottoscrizione IsNot Nothing Then
      For Each item As ItemUA In sottoscrizione.Items
        datatype = SharedFunctions.BuildInTypeToDatatype(item.Value.WrappedValue.TypeInfo)
        If mTabellaTipoDati.FindByID(datatype) IsNot Nothing Then
          mOPCItemsUA.Add(item)
        End If
      Next
    End If

    bsItemUA.ResetBindings(False)
    If mOPCItemsUA.Count = 0 Then
      cmbOPCItemUA.SelectedIndex = -1
    Else
      cmbOPCItemUA.SelectedIndex = 0
    End If
    cmbOPCItemUA_SelectedIndexChanged(Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Binds the session's subscriptions and loads the items of the first one directly; with no
  ''' session or no subscriptions the item list is emptied.
  ''' </summary>
  Private Sub cmbSessionUA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSessionUA.SelectedIndexChanged
    If cmbSessionUA.SelectedIndex = -1 Then
      bsSubscriptionUA.DataSource = Nothing
      getOPCItemsUA(Nothing)
    Else
      With CType(cmbSessionUA.SelectedItem, SessionUA)
        bsSubscriptionUA.DataSource = .Subscriptions
        If .Subscriptions.Count = 0 Then
          cmbSubscriptionUA.SelectedIndex = -1
          getOPCItemsUA(Nothing)
        Else
          cmbSubscriptionUA.SelectedIndex = 0
          getOPCItemsUA(.Subscriptions(0))
        End If
      End With
    End If
  End Sub
  ''' <summary>
  ''' Reloads the filtered UA items for the chosen subscription.
  ''' </summary>
  Private Sub cmbSubscriptionUA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSubscriptionUA.SelectedIndexChanged
    getOPCItemsUA(CType(cmbSubscriptionUA.SelectedItem, SubscriptionUA))
  End Sub

  ''' <summary>
  ''' A scalar extension object fills mProperties1 from its encodeable body and skips getDatatype.
  ''' Any other type defaults the property and derives the data types. Any selection marks the form
  ''' modified.
  ''' </summary>
  Private Sub cmbOPCItemUA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbOPCItemUA.SelectedIndexChanged
    If cmbOPCItemUA.SelectedIndex = -1 Then
      mOPCItemUA = Nothing
    Else
      mOPCItemUA = CType(cmbOPCItemUA.SelectedItem, ItemUA)
      Dim ti As Global.Opc.Ua.TypeInfo = mOPCItemUA.Value.WrappedValue.TypeInfo
      If ti.BuiltInType = BuiltInType.ExtensionObject Then
        If ti.ValueRank = ValueRanks.Scalar Then
          Dim ext As Global.Opc.Ua.ExtensionObject = CType(mOPCItemUA.Value.Value, Global.Opc.Ua.ExtensionObject)
          Dim body As IEncodeable = TryCast(ext.Body, IEncodeable)
          If body IsNot Nothing Then
            Dim p As PropertyInfo() = body.GetType().GetProperties()
            mProperties1.Clear()
            For Each prop As PropertyInfo In p
              ' Keeps only properties for which GetDataMemberName returns a name.
              If Global.Opc.Ua.Utils.GetDataMemberName(prop) IsNot Nothing Then
                mProperties1.Add(prop)
              End If
            Next
            bsPropertyInfo1.ResetBindings(False)
          End If
        End If
      Else
        If mMemoryArea.IsRegisterArea AndAlso cmbProperty.SelectedIndex = -1 AndAlso mOpcType = Finestre.OpcType.UA Then
          cmbProperty.SelectedIndex = 0
        End If
        getDatatype()
      End If
      modifica(True)
    End If
  End Sub


  ''' <summary>
  ''' Changing the property changes the OPC type, so both type labels are derived again.
  ''' </summary>
  Private Sub cmbProperty_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProperty.SelectedIndexChanged
    getDatatype()
  End Sub

  ''' <summary>
  ''' Derives the OPC type label from the current source and property, then passes the matching
  ''' Modbus type to setTipoDatoModbus. For DA arrays and BSTR, and for UA non-scalars, String and
  ''' ByteString, the length box is shown and prefilled. Example: a DA VT_BSTR item whose value is a
  ''' six-character string gives length 6.
  ''' </summary>
  Private Sub getDatatype()
    If mOpcType = OpcType.EA Then
      If cmbSubcondition.SelectedIndex = -1 Then
        lblTipoDatoOPC.Text = String.Empty
      Else
        Dim varType As VarEnum = SharedFunctions.ConnectedPropertiesToVarEnum(CType(cmbProperty.SelectedIndex, ConnectedProperties))
        lblTipoDatoOPC.Text = UtilityOPC.VarEnumToString(varType)
        setTipoDatoModbus(SharedFunctions.VarEnumToDatatype(varType))
      End If
    ElseIf mOpcType = OpcType.DA Then
      If mOPCItem Is Nothing Then
        lblTipoDatoOPC.Text = String.Empty
        lblTipoDato.Text = String.Empty
      Else
        Dim conProp As ConnectedProperties = CType(cmbProperty.SelectedIndex, ConnectedProperties)
        Dim varType As VarEnum = SharedFunctions.DAConnectedPropertiesToVarEnum(mOPCItem, conProp)
        lblTipoDatoOPC.Text = UtilityOPC.VarEnumToString(varType)
        If UtilityOPC.VarEnumIsArray(varType) OrElse varType = VarEnum.VT_BSTR Then
          txtLength.Visible = True
          Dim length As Integer = mLandadorApplication.Progetto.DefaultArrayLength
          ' A DA item with no value yet takes the project's default array length.
          If mOPCItem.Value IsNot Nothing Then
            If varType = VarEnum.VT_BSTR Then
              length = mOPCItem.Value.ToString().Length
            Else
              length = CType(mOPCItem.Value, Array).Length
            End If
          End If
          txtLength.SetValue(length)
        Else
          txtLength.Visible = False
        End If
        lblLength.Visible = txtLength.Visible
        setTipoDatoModbus(SharedFunctions.VarEnumToDatatype(varType))
      End If
    Else
      If mOPCItemUA Is Nothing Then
        lblTipoDatoOPC.Text = String.Empty
        lblTipoDato.Text = String.Empty
      Else
        Dim conProp As ConnectedProperties = CType(cmbProperty.SelectedIndex, ConnectedProperties)
        Dim ti As Global.Opc.Ua.TypeInfo = SharedFunctions.UAConnectedPropertiesToTypeInfo(mOPCItemUA, conProp)
        If ti.ValueRank <> ValueRanks.Scalar OrElse ti.BuiltInType = BuiltInType.String OrElse ti.BuiltInType = BuiltInType.ByteString Then
          txtLength.Visible = True
          Dim length As Integer
          If ti.BuiltInType = BuiltInType.String Then
            lblTipoDatoOPC.Text = FormUtils.TypeInfoToString(ti)
            length = mOPCItemUA.Value.Value.ToString().Length
            ' An empty UA string falls back to the project default length.
            If length = 0 Then length = mLandadorApplication.Progetto.DefaultArrayLength
          Else
            lblTipoDatoOPC.Text = FormUtils.TypeInfoToString(ti)
            length = CType(mOPCItemUA.Value.Value, Array).Length
            ' A UA array with 0 or 1 elements also falls back to the default, e.g. a one-element
            ' array gives DefaultArrayLength.
            If length < 2 Then length = mLandadorApplication.Progetto.DefaultArrayLength
          End If
          txtLength.SetValue(length)
        Else
          lblTipoDatoOPC.Text = FormUtils.TypeInfoToString(ti)
          txtLength.Visible = False
        End If
        lblLength.Visible = txtLength.Visible
        setTipoDatoModbus(SharedFunctions.BuildInTypeToDatatype(ti))
      End If
    End If
    ' Runs on every path, so even a derived change marks the form modified.
    modifica(True)
  End Sub

  ''' <summary>
  ''' Fills mTabellaTipoDati with the data types of this area for PLC type 0, one row per type id.
  ''' </summary>
  Private Sub getTipiDati()
    mTabellaTipoDati.Clear()
    Dim a As DefinitionDS.TipoDatiRow()
    a = ModbusUIConfig.Config.TipoDatiFindByIDTipoPLCIDTipoArea(0, mArea)
    For Each td As DefinitionDS.TipoDatiRow In a
      Dim re As Risorse.TabDS.ID_NomeRow = mTabellaTipoDati.FindByID(td.IDTipoDati)
      If re Is Nothing Then
        mTabellaTipoDati.AddID_NomeRow(td.IDTipoDati, td.ElencoTipoDatiRow.Nome)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Validates the derived type against mTabellaTipoDati. A valid type sets the label,
  ''' mTipoDatoModbus and the address tooltip range from mTipoDato, then adjusts the bit combo.
  ''' </summary>
  Private Sub setTipoDatoModbus(ByVal tipoDato As Integer)
    mTipoDato = ModbusUIConfig.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(tipoDato, mArea, 0)

    ' The DA and UA item lists are filtered against mTabellaTipoDati, but the AE path is not: a
    ' type missing from it clears the label, so the form is not valid.
    Dim td As Risorse.TabDS.ID_NomeRow = mTabellaTipoDati.FindByID(tipoDato)
    If td Is Nothing Then
      lblTipoDato.Text = String.Empty
      modifica(True)
      Return
    End If
    lblTipoDato.Text = td.Nome
    mTipoDatoModbus = td.ID

    TT.SetToolTip(txtIndirizzo, ValAmmessi)
    txtIndirizzo.AddMinMaxToToolTip(TT, mTipoDato.MinAddress, mTipoDato.MaxAddress)

    checkBit()
    modifica(True)
  End Sub

  ''' <summary>
  ''' In register areas the bit combo is shown only when the type row allows bits and is enabled
  ''' only for MB_DT_BIT; otherwise its selection is cleared to -1. Non-register areas hide it at
  ''' index 0.
  ''' </summary>
  Private Sub checkBit()
    If mMemoryArea.IsRegisterArea Then
      If Not mTipoDato.Bit Then cmbBit.SelectedIndex = -1 'si può togliere
      cmbBit.Visible = mTipoDato.Bit
      lblBit.Visible = cmbBit.Visible
      cmbBit.Enabled = mTipoDatoModbus = ModbusSlaveDataType.MB_DT_BIT
    Else
      cmbBit.SelectedIndex = 0
      cmbBit.Visible = False
      lblBit.Visible = False
    End If
  End Sub


  ''' <summary>
  ''' Remembers which edit control was left last, for doScroll.
  ''' </summary>
  Private Sub ctl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIndirizzo.Leave, cmbBit.Leave
    mControlloPrec = sender
  End Sub

  Private Sub textbox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
    selectText(sender)
  End Sub

  ''' <summary>
  ''' Saves the position so the next instance opens at the same place.
  ''' </summary>
  Private Sub frm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    mLeft = Left
    mTop = Top
  End Sub

  ''' <summary>
  ''' Shows or clears the box's validation error on mEP, then recomputes the button state.
  ''' </summary>
  Private Sub eventiValidating(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim txt As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
    If txt.IsValid Then
      mEP.SetError(txt, String.Empty)
    Else
      mEP.SetError(txt, txt.GetErrorMessage())
    End If
    modifica(True)
  End Sub

  ''' <summary>
  ''' Defaults for a new variable: address 1 and bit 0.
  ''' </summary>
  Private Sub cancella()
    lblNome.Text = String.Empty

    txtIndirizzo.Value = 1
    cmbBit.SelectedIndex = 0
  End Sub


  Private Sub applicaDriverAvviato()
    With mVariabile
    End With
  End Sub

  ''' <summary>
  ''' Selects the saved source by SelectedValue from parent to child. Each assignment fires a
  ''' handler that rebinds the lists below it, so a child set before its parent would be
  ''' overwritten.
  ''' </summary>
  Private Sub toFrm()
    With mVariabile
      lblNome.Text = .Name
      If TypeOf mMapping.Map1 Is OpcAeMap Then
        With CType(mMapping.Map1, OpcAeMap)
          cmbOPCServerAE.SelectedValue = .Condition.Server.ID
          cmbSuscription.SelectedValue = .Subscription.ClientHandle
          cmbCondition.SelectedValue = .Condition.UniqueName
          cmbProperty.SelectedIndex = .ConnectedProperty
        End With
      ElseIf TypeOf mMapping.Map1 Is OpcDaMap Then
        With CType(mMapping.Map1, OpcDaMap)
          cmbOPCServer.SelectedValue = .Item.Parent.Parent.ID
          cmbOPCGroup.SelectedValue = .Item.Parent.ClientHandle
          cmbOPCItem.SelectedValue = .Item.ClientHandle
          cmbProperty.SelectedIndex = .ConnectedProperty
        End With
      Else
        With CType(mMapping.Map1, OpcUaMap)
          cmbSessionUA.SelectedValue = .Item.Parent.Parent.Name
          cmbSubscriptionUA.SelectedValue = .Item.Parent.Name
          cmbOPCItemUA.SelectedValue = .Item.ID
          cmbProperty.SelectedIndex = .ConnectedProperty
        End With
      End If
      ' Address, length and bit come after the combos because getDatatype overwrites the length
      ' with a derived value.
      txtIndirizzo.SetValue(.AddressBase1)
      txtLength.SetValue(.Length)
      cmbBit.SelectedIndex = .Bit
    End With

    ' Last, because the handlers above marked the form modified.
    modifica(False)
  End Sub
  ''' <summary>
  ''' Address, bit and length edits mark the form dirty.
  ''' </summary>
  Private Sub controlChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIndirizzo.TextChanged, cmbBit.SelectedIndexChanged, txtLength.TextChanged
    If mIsInitialized Then modifica(True)
  End Sub
  ''' <summary>
  ''' Validity means only that a Modbus type label is shown. Duplication needs a valid, clean, saved
  ''' variable with the driver stopped.
  ''' </summary>
  Private Sub modifica(ByVal modificato As Boolean)
    mModificato = modificato
    Dim ok As Boolean = lblTipoDato.Text.IsNotEmptyOrWhiteSpace()
    mIsOK = ok
    NavigationBar.UpdateNavButtons(elementIndex, elementsCount, ok, modificato)
    btnDuplica.Enabled = ok AndAlso (Not modificato) AndAlso (Not mLandadorApplication.DriverAvviato) AndAlso (Not mNuova)
  End Sub

  ''' <summary>
  ''' The type match is exact, so subclasses are skipped, and the cast needs RegExTextBox2 to derive
  ''' from TextBox.
  ''' </summary>
  Private Sub selectText(ByVal c As Object)
    If c IsNot Nothing AndAlso (c.GetType Is GetType(TextBox) OrElse c.GetType Is GetType(Controlli.RegExTextBox2)) Then DirectCast(c, TextBox).SelectAll()
  End Sub

  ''' <summary>
  ''' Copies the current variable under a new name at the next free position, maps it to the same
  ''' OPC selection, makes it current and scrolls to it.
  ''' </summary>
  Private Sub btnDuplica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDuplica.Click
    Dim v As New Variable
    With v
      .Name = SharedFunctions.GetVarName(mMemoryArea)
      .AddressBase1 = mVariabile.AddressBase1
      .Bit = mVariabile.Bit
      .Length = mVariabile.Length

      .DataType = mVariabile.DataType
      If mMemoryArea.IsRegisterArea AndAlso .DataType = ModbusSlaveDataType.MB_DT_BIT Then
        ' A register bit advances to the next bit and wraps past 15, e.g. address 10 bit 15 gives
        ' address 11 bit 0.
        If .Bit = 15 Then
          .Bit = 0
          .AddressBase1 += 1US
        Else
          .Bit += 1
        End If
      Else
        ' Any other type advances by the registers or bits the original covers, e.g. a DINT (2
        ' registers) at address 10 gives 12, and an array of 5 INT at address 10 gives 15.
        .AddressBase1 += CUShort(mVariabile.NumElements)
      End If
    End With
    mVariabile = v
    mMemoryArea.Variables.Add(mVariabile)

    If mOpcType = OpcType.EA Then
      mMapping = New Mapping.Mapping(New OpcAeMap(CType(cmbSuscription.SelectedItem, Subscription), mCondition, CType(cmbProperty.SelectedIndex, ConnectedProperties)), New ModbusSlaveMap(mVariabile))
    ElseIf mOpcType = OpcType.DA Then
      mMapping = New Mapping.Mapping(New OpcDaMap(mOPCItem, CType(cmbProperty.SelectedIndex, ConnectedProperties)), New ModbusSlaveMap(mVariabile))
    Else
      mMapping = New Mapping.Mapping(New OpcUaMap(mOPCItemUA, CType(cmbProperty.SelectedIndex, ConnectedProperties)), New ModbusSlaveMap(mVariabile))
    End If
    mLandadorApplication.Progetto.Mappings.Add(mMapping)
    mLandadorApplication.Progetto.DictionaryVars.Add(mVariabile, mMapping)

    ' The new variable is the last in the area; since the form is clean here, doScroll only loads
    ' it.
    doScroll(mMemoryArea.Variables.Count - 1)
    modifica(False)
    mLandadorApplication.Modificato = True
    mLandadorApplication.FormMain.AggiornaGrids(True)
  End Sub

  ''' <summary>
  ''' The variable last edited or created by the form.
  ''' </summary>
  Public ReadOnly Property Variabile() As Variable
    Get
      Return mVariabile
    End Get
  End Property

#Region "Scrolling"
  ''' <summary>
  ''' Acts only while the form is valid: it applies pending changes, loads the variable at index,
  ''' derives its OPC kind from its mapping and shows the matching group box.
  ''' </summary>
  Private Sub doScroll(ByVal index As Integer)
    If mIsOK Then
      If mModificato Then applica()
      mVariabile = mMemoryArea.Variables(index)
      mMapping = mLandadorApplication.Progetto.DictionaryVars(mVariabile)
      If TypeOf mMapping.Map1 Is OpcAeMap Then
        mOpcType = OpcType.EA
      ElseIf TypeOf mMapping.Map1 Is OpcDaMap Then
        mOpcType = OpcType.DA
      Else
        mOpcType = OpcType.UA
      End If
      gbOPCItem.Visible = mOpcType = OpcType.DA
      gbOPCCondition.Visible = mOpcType = OpcType.EA
      gbOPCItemUA.Visible = mOpcType = OpcType.UA

      toFrm()
    End If
    ' If a navigation button had focus, focus returns to the last edit control. Otherwise the
    ' focused control is cleared and set again so it regains focus on the new values.
    If ActiveControl.GetType Is GetType(Windows.Forms.Button) Then
      If mControlloPrec IsNot Nothing Then ActiveControl = mControlloPrec
    Else
      Dim c As Control = ActiveControl
      ActiveControl = Nothing
      ActiveControl = c
    End If
  End Sub
  Private ReadOnly Property elementsCount() As Integer
    Get
      Return mMemoryArea.Variables.Count
    End Get
  End Property

  Private ReadOnly Property elementIndex() As Integer
    Get
      ' -1 while the form edits a variable not yet added.
      Return mMemoryArea.Variables.IndexOf(mVariabile)
    End Get
  End Property

  ''' <summary>
  ''' PageDown and PageUp move one variable, staying within the area's list.
  ''' </summary>
  Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    If mIsOK Then
      If e.KeyCode = Keys.PageDown Then
        Dim i As Integer = elementIndex
        If i < elementsCount - 1 Then
          doScroll(i + 1)
        End If
      ElseIf e.KeyCode = Keys.PageUp Then
        Dim i As Integer = elementIndex
        If i > 0 Then
          doScroll(i - 1)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Maps a navigation bar request to a variable index for doScroll.
  ''' </summary>
  Private Sub performScroll(ByVal type As Controlli.NavigationBar.PerformScrollType)
    Select Case type
      Case Controlli.NavigationBar.PerformScrollType.First : doScroll(0)
      Case Controlli.NavigationBar.PerformScrollType.Next : doScroll(elementIndex + 1)
      Case Controlli.NavigationBar.PerformScrollType.Previous : doScroll(elementIndex - 1)
      Case Controlli.NavigationBar.PerformScrollType.Last : doScroll(elementsCount - 1)
    End Select

  End Sub
#End Region

End Class
End Namespace
