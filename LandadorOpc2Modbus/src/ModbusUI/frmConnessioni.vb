Imports Landador.Controlli
Imports Landador.Extensions
Imports Landador.Modbus
Imports Landador.ModbusUI.Risorse

Namespace ModbusUI
''' <summary>
''' Connection settings of a Modbus slave: its name, the address and port it listens on and its
''' unit id. Opened without a node, it adds a new slave to the project and to the main form's tree.
''' </summary>
Public Class frmConnessioni

    Private ReadOnly mApp As IModbusSlaveApplication
    Private mNodo As NodoSlave
    Private mIsOK As Boolean
    Private mIsModificato As Boolean
    Private ReadOnly mEP As New ErrorProvider

    Public Sub New(app As IModbusSlaveApplication)
        Me.New(app, Nothing)
    End Sub

    Public Sub New(app As IModbusSlaveApplication, nodo As NodoSlave)
        InitializeComponent()
        mApp = app
        mNodo = nodo
    End Sub

    ''' <summary>
    ''' The project's slaves. IModbusSlaveProject has no member for them, so they are read late
    ''' bound from the program's project object (its Slaves property).
    ''' </summary>
    Private ReadOnly Property slaves As ModbusSlaves
        Get
            Return CType(CObj(mApp.Project).Slaves, ModbusSlaves)
        End Get
    End Property

#Region "Eventi"

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Icon = mApp.Icon
        AcceptButton = NavigationBar.btnOK
        CancelButton = NavigationBar.btnCancel
        If Owner IsNot Nothing AndAlso Owner.BackColor <> SystemColors.Control Then BackColor = Owner.BackColor
        txtPorta.AddMinMaxToToolTip(TT, 1, 65535)
        txtUnitId.AddMinMaxToToolTip(TT, 0, 255)
        ' The settings of a running slave can't change.
        gbConnessione.Enabled = Not mApp.DriverAvviato
        toFrm()
    End Sub

    Private Sub NavigationBar_ButtonOkClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonOkClick
        If mIsModificato Then fromFrm()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonApplyClick
        fromFrm()
    End Sub

    Private Sub NavigationBar_ButtonHelpClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonHelpClick
        mApp.HTMLHelp?.VisualizzaTopic(Tag.ToString, Me)
    End Sub

    Private Sub controlChanged(sender As Object, e As EventArgs) Handles txtNome.TextChanged, txtIndirizzo.TextChanged, txtPorta.ValueChanged, txtUnitId.ValueChanged
        modificato(True)
    End Sub

#End Region

#Region "Metodi privati"

    Private Sub toFrm()
        Dim s = If(mNodo Is Nothing, New ModbusSlave With {.Name = nuovoNome()}, mNodo.Slave)
        txtNome.Text = s.Name
        txtIndirizzo.Text = s.Address
        txtPorta.SetValue(s.Port)
        txtUnitId.SetValue(s.UnitId)
        ' A new slave is added by OK even if nothing was typed.
        modificato(mNodo Is Nothing)
    End Sub

    Private Sub fromFrm()
        If Not mIsOK Then Return
        Dim s = If(mNodo Is Nothing, New ModbusSlave, mNodo.Slave)
        s.Name = txtNome.Text
        s.Address = txtIndirizzo.Text
        s.Port = txtPorta.IntegerValue
        s.UnitId = txtUnitId.ByteValue
        If mNodo Is Nothing Then
            slaves.Add(s)
            mNodo = New NodoSlave(mApp.MainForm, s) With {.Logger = mApp.Logger}
            Dim tv = mApp.MainForm.GetTreeView()
            tv.Nodes.Add(mNodo)
            tv.SelectedNode = mNodo
        Else
            mNodo.UpdateText()
        End If
        mApp.Modificato = True
        modificato(False)
    End Sub

    ''' <summary>"Slave1", "Slave2"... the first name no slave has.</summary>
    Private Function nuovoNome() As String
        Dim i = 1
        Do While slaves.Contains("Slave" & i)
            i += 1
        Loop
        Return "Slave" & i
    End Function

    ''' <summary>Checks the fields, shows what is wrong and enables OK and Apply.</summary>
    Private Sub modificato(modificato As Boolean)
        mIsModificato = modificato
        mIsOK = True
        For Each t In {txtNome, txtIndirizzo}
            mEP.SetError(t, If(t.IsValid, String.Empty, t.GetErrorMessage()))
            mIsOK = mIsOK AndAlso t.IsValid
        Next
        If txtNome.IsValid AndAlso slaves.Contains(txtNome.Text) AndAlso slaves(txtNome.Text) IsNot mNodo?.Slave Then
            mEP.SetError(txtNome, TestiModbusUI.NomeEsistente)
            mIsOK = False
        End If
        mIsOK = mIsOK AndAlso Not mApp.DriverAvviato
        NavigationBar.UpdateNavButtons(mIsOK, modificato)
    End Sub

#End Region

End Class
End Namespace
