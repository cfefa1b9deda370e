Imports Landador.Controlli
Imports Landador.Extensions
Imports Landador.Modbus
Imports Landador.ModbusUI.Risorse

Namespace ModbusUI
''' <summary>
''' A slave's memory area: its type (coils, discrete inputs, input or holding registers) and its
''' length; the addresses go from 1 to the length. Opened without an area node, it adds a new area
''' to the slave and to its node.
''' </summary>
Public Class frmMemoryArea

    Private ReadOnly mApp As IModbusSlaveApplication
    Private ReadOnly mNodoSlave As NodoSlave
    ''' <summary>
    ''' Stays Nothing for a new area until the first successful save; fromFrm then sets it, so a
    ''' later Apply or OK edits that area instead of adding a second one.
    ''' </summary>
    Private mNodo As NodoMemoryArea
    ''' <summary>
    ''' Set by modificato from the validation result; fromFrm writes nothing while it is False.
    ''' </summary>
    Private mIsOK As Boolean
    Private mIsModificato As Boolean
    ''' <summary>
    ''' Setting the controls in toFrm raises their change events, and this flag keeps those from
    ''' marking the form modified before loading ends.
    ''' </summary>
    Private mLoaded As Boolean
    Private ReadOnly mEP As New ErrorProvider

    Public Sub New(app As IModbusSlaveApplication, nodoSlave As NodoSlave)
        Me.New(app, nodoSlave, Nothing)
    End Sub

    Public Sub New(app As IModbusSlaveApplication, nodoSlave As NodoSlave, nodo As NodoMemoryArea)
        InitializeComponent()
        mApp = app
        mNodoSlave = nodoSlave
        mNodo = nodo
    End Sub

#Region "Eventi"

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Icon = mApp.Icon
        AcceptButton = NavigationBar.btnOK
        CancelButton = NavigationBar.btnCancel
        If Owner IsNot Nothing AndAlso Owner.BackColor <> SystemColors.Control Then BackColor = Owner.BackColor
        cmbTipo.DisplayMember = "Nome"
        cmbTipo.ValueMember = "ID"
        cmbTipo.DataSource = ModbusUIConfig.Config.Definition.ElencoArea
        txtLunghezza.AddMinMaxToToolTip(TT, 1, 65535)
        ' The areas of a running slave can't change.
        gbArea.Enabled = Not mApp.DriverAvviato
        toFrm()
        mLoaded = True
        ' A new area starts as modified, so it can be saved at once with the proposed values; an
        ' existing area starts unmodified.
        modificato(mNodo Is Nothing)
    End Sub

    Private Sub NavigationBar_ButtonOkClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonOkClick
        ' Only a modified form is written, and fromFrm itself also returns while the fields are
        ' not valid.
        If mIsModificato Then fromFrm()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonApplyClick
        ' Apply writes even without changes, as long as the fields are valid.
        fromFrm()
    End Sub

    Private Sub NavigationBar_ButtonHelpClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonHelpClick
        ' The form's Tag is used as the help topic key.
        mApp.HTMLHelp?.VisualizzaTopic(Tag.ToString, Me)
    End Sub

    Private Sub controlChanged(sender As Object, e As EventArgs) Handles cmbTipo.SelectedIndexChanged, txtLunghezza.ValueChanged
        If mLoaded Then modificato(True)
    End Sub

#End Region

#Region "Metodi privati"

    Private ReadOnly Property tipo As DataModel
        Get
            ' SelectedValue holds the ID of the chosen ElencoArea entry, which is read as a
            ' DataModel value.
            Return CType(cmbTipo.SelectedValue, DataModel)
        End Get
    End Property

    Private Sub toFrm()
        If mNodo Is Nothing Then
            ' Holding registers, or else another type the slave has no area of.
            Dim liberi = ModbusUIConfig.Config.Definition.ElencoArea.Where(Function(r) Not mNodoSlave.Slave.MemoryAreas.Any(Function(a) a.Type = r.ID)).OrderByDescending(Function(r) r.ID)
            ' When the slave already has every type, holding registers are proposed anyway, and
            ' modificato then reports the duplicate.
            cmbTipo.SelectedValue = If(liberi.Any(), liberi.First.ID, CInt(DataModel.HoldingRegister))
            txtLunghezza.SetValue(100)
        Else
            cmbTipo.SelectedValue = CInt(mNodo.MemoryArea.Type)
            txtLunghezza.SetValue(mNodo.MemoryArea.Length)
        End If
    End Sub

    Private Sub fromFrm()
        If Not mIsOK Then Return
        If mNodo Is Nothing Then
            Dim area As New MemoryArea With {.Type = tipo, .Length = txtLunghezza.IntegerValue}
            ' The area goes into the slave first, and then its node is added under the slave node
            ' and selected.
            mNodoSlave.Slave.MemoryAreas.Add(area)
            mNodo = New NodoMemoryArea(area)
            mNodoSlave.Nodes.Add(mNodo)
            mNodoSlave.Expand()
            If mNodoSlave.TreeView IsNot Nothing Then mNodoSlave.TreeView.SelectedNode = mNodo
        Else
            With mNodo.MemoryArea
                If .Type <> tipo Then
                    .Type = tipo
                    ' The name follows the type again, so that it stays unique in the slave.
                    .Name = Nothing
                End If
                .Length = txtLunghezza.IntegerValue
            End With
            mNodo.UpdateText()
        End If
        ' The whole application is marked modified. Passing False then turns Apply off until the
        ' next change.
        mApp.Modificato = True
        modificato(False)
    End Sub

    ''' <summary>Registers (or bits) the area's variables need: up to the last one they cover.</summary>
    Private Function lunghezzaMinima() As Integer
        ' With no variables the minimum is 1. A variable at AddressBase1 10 with 4 elements covers
        ' 10 to 13, so the length must be at least 13.
        If mNodo Is Nothing OrElse mNodo.MemoryArea.Variables.Count = 0 Then Return 1
        Return mNodo.MemoryArea.Variables.Max(Function(v) CInt(v.AddressBase1) - 1 + v.NumElements)
    End Function

    ''' <summary>Checks the fields, shows what is wrong and enables OK and Apply.</summary>
    Private Sub modificato(modificato As Boolean)
        mIsModificato = modificato
        ' Nothing can be saved while the driver runs, whatever the fields say.
        mIsOK = Not mApp.DriverAvviato
        ' For a new area this is Nothing, so the check below compares the chosen type with every
        ' existing area.
        Dim area = mNodo?.MemoryArea
        Dim errTipo = String.Empty
        ' The type of an area that already has variables can't change.
        If area IsNot Nothing AndAlso area.Type <> tipo AndAlso area.Variables.Count > 0 Then
            errTipo = TestiModbusUI.TipoConVariabili
        ElseIf mNodoSlave.Slave.MemoryAreas.Any(Function(a) a IsNot area AndAlso (a.Type = tipo OrElse a.Name = tipo.ToString)) Then
            errTipo = TestiModbusUI.AreaEsistente
        End If
        mEP.SetError(cmbTipo, errTipo)
        Dim min = lunghezzaMinima()
        mEP.SetError(txtLunghezza, If(txtLunghezza.IntegerValue < min, String.Format(TestiModbusUI.LunghezzaMinima, min), String.Empty))
        mIsOK = mIsOK AndAlso errTipo = String.Empty AndAlso txtLunghezza.IntegerValue >= min
        ' The prefix is the type's numeric value plus "x". For example, a value of 4 and a length
        ' of 100 show "4x00001 - 4x00100".
        Dim prefix = CInt(tipo).ToString & "x"
        lblRange.Text = prefix & "00001 - " & prefix & txtLunghezza.IntegerValue.ToString("00000")
        NavigationBar.UpdateNavButtons(mIsOK, modificato)
    End Sub

#End Region

End Class
End Namespace
