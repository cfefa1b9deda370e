Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ServerCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(ServerCtl))
        splitCont = New SplitContainer()
        grdSession = New C1.Win.C1FlexGrid.C1FlexGrid()
        bsSessionRow = New BindingSource(components)
        lblSessioni = New Label()
        grdSubscription = New C1.Win.C1FlexGrid.C1FlexGrid()
        bsSubscription = New BindingSource(components)
        lblSottoscrizioni = New Label()
        pnlAddress = New Panel()
        btnToClipboard = New Controlli.ButtonEx2()
        lblEndpoints = New Label()
        cmbUrl = New Controlli.ComboBoxEx2()
        CType(splitCont, ComponentModel.ISupportInitialize).BeginInit()
        splitCont.Panel1.SuspendLayout()
        splitCont.Panel2.SuspendLayout()
        splitCont.SuspendLayout()
        CType(grdSession, ComponentModel.ISupportInitialize).BeginInit()
        CType(bsSessionRow, ComponentModel.ISupportInitialize).BeginInit()
        CType(grdSubscription, ComponentModel.ISupportInitialize).BeginInit()
        CType(bsSubscription, ComponentModel.ISupportInitialize).BeginInit()
        pnlAddress.SuspendLayout()
        SuspendLayout()
        ' 
        ' splitCont
        ' 
        splitCont.BorderStyle = BorderStyle.FixedSingle
        resources.ApplyResources(splitCont, "splitCont")
        splitCont.Name = "splitCont"
        ' 
        ' splitCont.Panel1
        ' 
        splitCont.Panel1.Controls.Add(grdSession)
        splitCont.Panel1.Controls.Add(lblSessioni)
        resources.ApplyResources(splitCont.Panel1, "splitCont.Panel1")
        ' 
        ' splitCont.Panel2
        ' 
        splitCont.Panel2.Controls.Add(grdSubscription)
        splitCont.Panel2.Controls.Add(lblSottoscrizioni)
        resources.ApplyResources(splitCont.Panel2, "splitCont.Panel2")
        ' 
        ' grdSession
        ' 
        grdSession.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        grdSession.AllowEditing = False
        grdSession.AutoGenerateColumns = False
        grdSession.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Static
        resources.ApplyResources(grdSession, "grdSession")
        grdSession.DataSource = bsSessionRow
        grdSession.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Bold
        grdSession.Name = "grdSession"
        grdSession.Rows.Count = 1
        grdSession.Rows.DefaultSize = 18
        grdSession.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        grdSession.StyleInfo = resources.GetString("grdSession.StyleInfo")
        grdSession.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        ' 
        ' bsSessionRow
        ' 
        bsSessionRow.DataSource = GetType(Server.SessionRow)
        ' 
        ' lblSessioni
        ' 
        resources.ApplyResources(lblSessioni, "lblSessioni")
        lblSessioni.ForeColor = Color.Blue
        lblSessioni.Name = "lblSessioni"
        ' 
        ' grdSubscription
        ' 
        grdSubscription.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        grdSubscription.AllowEditing = False
        grdSubscription.AutoGenerateColumns = False
        grdSubscription.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Static
        resources.ApplyResources(grdSubscription, "grdSubscription")
        grdSubscription.DataSource = bsSubscription
        grdSubscription.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Bold
        grdSubscription.Name = "grdSubscription"
        grdSubscription.Rows.Count = 1
        grdSubscription.Rows.DefaultSize = 18
        grdSubscription.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        grdSubscription.StyleInfo = resources.GetString("grdSubscription.StyleInfo")
        grdSubscription.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        ' 
        ' bsSubscription
        ' 
        bsSubscription.DataSource = GetType(Opc.Ua.Server.Subscription)
        ' 
        ' lblSottoscrizioni
        ' 
        resources.ApplyResources(lblSottoscrizioni, "lblSottoscrizioni")
        lblSottoscrizioni.ForeColor = Color.Blue
        lblSottoscrizioni.Name = "lblSottoscrizioni"
        ' 
        ' pnlAddress
        ' 
        pnlAddress.Controls.Add(btnToClipboard)
        pnlAddress.Controls.Add(lblEndpoints)
        pnlAddress.Controls.Add(cmbUrl)
        resources.ApplyResources(pnlAddress, "pnlAddress")
        pnlAddress.Name = "pnlAddress"
        ' 
        ' btnToClipboard
        ' 
        resources.ApplyResources(btnToClipboard, "btnToClipboard")
        btnToClipboard.Name = "btnToClipboard"
        btnToClipboard.UseVisualStyleBackColor = True
        ' 
        ' lblEndpoints
        ' 
        resources.ApplyResources(lblEndpoints, "lblEndpoints")
        lblEndpoints.Name = "lblEndpoints"
        ' 
        ' cmbUrl
        ' 
        resources.ApplyResources(cmbUrl, "cmbUrl")
        cmbUrl.DropDownStyle = ComboBoxStyle.DropDownList
        cmbUrl.FormattingEnabled = True
        cmbUrl.Name = "cmbUrl"
        ' 
        ' ServerCtl
        ' 
        resources.ApplyResources(Me, "$this")
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(splitCont)
        Controls.Add(pnlAddress)
        Name = "ServerCtl"
        splitCont.Panel1.ResumeLayout(False)
        splitCont.Panel2.ResumeLayout(False)
        CType(splitCont, ComponentModel.ISupportInitialize).EndInit()
        splitCont.ResumeLayout(False)
        CType(grdSession, ComponentModel.ISupportInitialize).EndInit()
        CType(bsSessionRow, ComponentModel.ISupportInitialize).EndInit()
        CType(grdSubscription, ComponentModel.ISupportInitialize).EndInit()
        CType(bsSubscription, ComponentModel.ISupportInitialize).EndInit()
        pnlAddress.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Private WithEvents pnlAddress As Panel
    Private WithEvents lblEndpoints As Label
    Private WithEvents cmbUrl As Controlli.ComboBoxEx2
    Private WithEvents splitCont As SplitContainer
    Friend WithEvents btnToClipboard As Controlli.ButtonEx2
    Friend WithEvents grdSession As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsSessionRow As BindingSource
    Friend WithEvents grdSubscription As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsSubscription As BindingSource
    Friend WithEvents lblSessioni As Label
    Friend WithEvents lblSottoscrizioni As Label
End Class
End Namespace
