Namespace Finestre

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMapping
    Inherits System.Windows.Forms.Form
#Region " Codice generato da Progettazione Windows Form "

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents grd As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pnl As System.Windows.Forms.Panel
    Friend WithEvents VSplitter As System.Windows.Forms.Splitter
    Friend WithEvents grdOPC As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pnlDX_Bottom As System.Windows.Forms.Panel
    Friend WithEvents MyImageList1 As Controlli.IconImageList
    Friend WithEvents pnlSX As System.Windows.Forms.Panel
    Friend WithEvents lblPnlSX As System.Windows.Forms.Label
    Friend WithEvents lblPnlDX As System.Windows.Forms.Label
    Friend WithEvents lblProperty As System.Windows.Forms.Label
    Friend WithEvents lbProperty As System.Windows.Forms.CheckedListBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMapping))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.grd = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsElimina = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnl = New System.Windows.Forms.Panel()
        Me.pnlDX = New System.Windows.Forms.Panel()
        Me.grdOPC = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.pnlDX_Bottom = New System.Windows.Forms.Panel()
        Me.lbProperty = New System.Windows.Forms.CheckedListBox()
        Me.lblProperty = New System.Windows.Forms.Label()
        Me.lblPnlDX = New System.Windows.Forms.Label()
        Me.VSplitter = New System.Windows.Forms.Splitter()
        Me.pnlSX = New System.Windows.Forms.Panel()
        Me.lblPnlSX = New System.Windows.Forms.Label()
        Me.btnClose = New Landador.Controlli.ButtonEx2()
        Me.pnlDown = New System.Windows.Forms.Panel()
        Me.chkSelezioneAutomatica = New System.Windows.Forms.CheckBox()
        Me.btnHelp = New Landador.Controlli.ButtonEx2()
        Me.MyImageList1 = New Landador.Controlli.IconImageList()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cms.SuspendLayout()
        Me.pnl.SuspendLayout()
        Me.pnlDX.SuspendLayout()
        CType(Me.grdOPC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDX_Bottom.SuspendLayout()
        Me.pnlSX.SuspendLayout()
        Me.pnlDown.SuspendLayout()
        Me.SuspendLayout()
        '
        'grd
        '
        Me.grd.AllowDelete = True
        Me.grd.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grd.AllowEditing = False
        Me.grd.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.grd.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        resources.ApplyResources(Me.grd, "grd")
        Me.grd.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.grd.ContextMenuStrip = Me.cms
        Me.grd.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.grd.ExtendLastCol = True
        Me.grd.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.grd.Name = "grd"
        Me.grd.Rows.Count = 2
        Me.grd.Rows.DefaultSize = 18
        Me.grd.Rows.MaxSize = 20
        Me.grd.Rows.MinSize = 20
        Me.grd.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grd.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.grd.StyleInfo = resources.GetString("grd.StyleInfo")
        Me.grd.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Lines
        Me.grd.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'cms
        '
        Me.MyImageList1.SetImageList(Me.cms, CBool(resources.GetObject("cms.ImageList")))
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsElimina})
        Me.cms.Name = "cms"
        resources.ApplyResources(Me.cms, "cms")
        '
        'cmsElimina
        '
        resources.ApplyResources(Me.cmsElimina, "cmsElimina")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsElimina, resources.GetString("cmsElimina.ImageKeyTSI"))
        Me.cmsElimina.Name = "cmsElimina"
        '
        'pnl
        '
        Me.pnl.Controls.Add(Me.pnlDX)
        Me.pnl.Controls.Add(Me.VSplitter)
        Me.pnl.Controls.Add(Me.pnlSX)
        resources.ApplyResources(Me.pnl, "pnl")
        Me.pnl.Name = "pnl"
        '
        'pnlDX
        '
        Me.pnlDX.Controls.Add(Me.grdOPC)
        Me.pnlDX.Controls.Add(Me.pnlDX_Bottom)
        Me.pnlDX.Controls.Add(Me.lblPnlDX)
        resources.ApplyResources(Me.pnlDX, "pnlDX")
        Me.pnlDX.Name = "pnlDX"
        '
        'grdOPC
        '
        Me.grdOPC.AllowEditing = False
        Me.grdOPC.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        resources.ApplyResources(Me.grdOPC, "grdOPC")
        Me.grdOPC.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.grdOPC.ExtendLastCol = True
        Me.grdOPC.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.grdOPC.Name = "grdOPC"
        Me.grdOPC.Rows.Count = 2
        Me.grdOPC.Rows.DefaultSize = 18
        Me.grdOPC.Rows.MaxSize = 20
        Me.grdOPC.Rows.MinSize = 20
        Me.grdOPC.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.grdOPC.StyleInfo = resources.GetString("grdOPC.StyleInfo")
        Me.grdOPC.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Lines
        Me.grdOPC.UseCompatibleTextRendering = True
        Me.grdOPC.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'pnlDX_Bottom
        '
        Me.pnlDX_Bottom.Controls.Add(Me.lbProperty)
        Me.pnlDX_Bottom.Controls.Add(Me.lblProperty)
        resources.ApplyResources(Me.pnlDX_Bottom, "pnlDX_Bottom")
        Me.pnlDX_Bottom.Name = "pnlDX_Bottom"
        '
        'lbProperty
        '
        resources.ApplyResources(Me.lbProperty, "lbProperty")
        Me.lbProperty.CheckOnClick = True
        Me.lbProperty.FormattingEnabled = True
        Me.lbProperty.MultiColumn = True
        Me.lbProperty.Name = "lbProperty"
        '
        'lblProperty
        '
        resources.ApplyResources(Me.lblProperty, "lblProperty")
        Me.lblProperty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblProperty.ForeColor = System.Drawing.Color.Blue
        Me.lblProperty.Name = "lblProperty"
        '
        'lblPnlDX
        '
        resources.ApplyResources(Me.lblPnlDX, "lblPnlDX")
        Me.lblPnlDX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPnlDX.ForeColor = System.Drawing.Color.Blue
        Me.lblPnlDX.Name = "lblPnlDX"
        '
        'VSplitter
        '
        resources.ApplyResources(Me.VSplitter, "VSplitter")
        Me.VSplitter.Name = "VSplitter"
        Me.VSplitter.TabStop = False
        '
        'pnlSX
        '
        Me.pnlSX.Controls.Add(Me.lblPnlSX)
        Me.pnlSX.Controls.Add(Me.grd)
        resources.ApplyResources(Me.pnlSX, "pnlSX")
        Me.pnlSX.Name = "pnlSX"
        '
        'lblPnlSX
        '
        resources.ApplyResources(Me.lblPnlSX, "lblPnlSX")
        Me.lblPnlSX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPnlSX.ForeColor = System.Drawing.Color.Blue
        Me.lblPnlSX.Name = "lblPnlSX"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.MyImageList1.SetImageList(Me.btnClose, CBool(resources.GetObject("btnClose.ImageList")))
        Me.btnClose.Name = "btnClose"
        '
        'pnlDown
        '
        Me.pnlDown.Controls.Add(Me.chkSelezioneAutomatica)
        Me.pnlDown.Controls.Add(Me.btnHelp)
        Me.pnlDown.Controls.Add(Me.btnClose)
        resources.ApplyResources(Me.pnlDown, "pnlDown")
        Me.pnlDown.Name = "pnlDown"
        '
        'chkSelezioneAutomatica
        '
        Me.chkSelezioneAutomatica.Checked = True
        Me.chkSelezioneAutomatica.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkSelezioneAutomatica, "chkSelezioneAutomatica")
        Me.chkSelezioneAutomatica.Name = "chkSelezioneAutomatica"
        Me.chkSelezioneAutomatica.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        '
        'frmMapping
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnl)
        Me.Controls.Add(Me.pnlDown)
        Me.MinimizeBox = False
        Me.Name = "frmMapping"
        Me.ShowInTaskbar = False
        Me.Tag = "Mapping.htm"
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cms.ResumeLayout(False)
        Me.pnl.ResumeLayout(False)
        Me.pnlDX.ResumeLayout(False)
        CType(Me.grdOPC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDX_Bottom.ResumeLayout(False)
        Me.pnlSX.ResumeLayout(False)
        Me.pnlDown.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlDown As System.Windows.Forms.Panel
    Friend WithEvents btnHelp As Controlli.ButtonEx2
    Friend WithEvents btnClose As Controlli.ButtonEx2
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsElimina As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlDX As System.Windows.Forms.Panel
    Friend WithEvents chkSelezioneAutomatica As System.Windows.Forms.CheckBox

#End Region


End Class

End Namespace
