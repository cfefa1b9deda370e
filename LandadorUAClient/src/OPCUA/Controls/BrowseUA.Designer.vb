Namespace OPCUA.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BrowseUA
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BrowseUA))
        Me.TV = New Landador.Controlli.TreeViewEx()
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsAggiungiTutte = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsAggiorna = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCall = New System.Windows.Forms.ToolStripMenuItem()
        Me.sc = New System.Windows.Forms.SplitContainer()
        Me.grdAtt = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.MyIconImageList1 = New Landador.ImageList.MyIconImageList()
        Me.cms.SuspendLayout()
        CType(Me.sc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sc.Panel1.SuspendLayout()
        Me.sc.Panel2.SuspendLayout()
        Me.sc.SuspendLayout()
        CType(Me.grdAtt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TV
        '
        resources.ApplyResources(Me.TV, "TV")
        Me.MyIconImageList1.SetImageList(Me.TV, CType(resources.GetObject("TV.ImageList"), Boolean))
        Me.TV.Name = "TV"
        '
        'cms
        '
        Me.MyIconImageList1.SetImageList(Me.cms, CType(resources.GetObject("cms.ImageList"), Boolean))
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsAggiungiTutte, Me.cmsSep1, Me.cmsAggiorna, Me.cmsCall})
        Me.cms.Name = "cms"
        resources.ApplyResources(Me.cms, "cms")
        '
        'cmsAggiungiTutte
        '
        resources.ApplyResources(Me.cmsAggiungiTutte, "cmsAggiungiTutte")
        Me.MyIconImageList1.SetImageKeyTSI(Me.cmsAggiungiTutte, resources.GetString("cmsAggiungiTutte.ImageKeyTSI"))
        Me.cmsAggiungiTutte.Name = "cmsAggiungiTutte"
        '
        'cmsSep1
        '
        Me.cmsSep1.Name = "cmsSep1"
        resources.ApplyResources(Me.cmsSep1, "cmsSep1")
        '
        'cmsAggiorna
        '
        resources.ApplyResources(Me.cmsAggiorna, "cmsAggiorna")
        Me.MyIconImageList1.SetImageKeyTSI(Me.cmsAggiorna, resources.GetString("cmsAggiorna.ImageKeyTSI"))
        Me.cmsAggiorna.Name = "cmsAggiorna"
        '
        'cmsCall
        '
        Me.MyIconImageList1.SetImageKeyTSI(Me.cmsCall, resources.GetString("cmsCall.ImageKeyTSI"))
        Me.cmsCall.Name = "cmsCall"
        resources.ApplyResources(Me.cmsCall, "cmsCall")
        '
        'sc
        '
        resources.ApplyResources(Me.sc, "sc")
        Me.sc.Name = "sc"
        '
        'sc.Panel1
        '
        Me.sc.Panel1.Controls.Add(Me.TV)
        '
        'sc.Panel2
        '
        Me.sc.Panel2.Controls.Add(Me.grdAtt)
        '
        'grdAtt
        '
        Me.grdAtt.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdAtt.AutoGenerateColumns = False
        Me.grdAtt.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        resources.ApplyResources(Me.grdAtt, "grdAtt")
        Me.grdAtt.ExtendLastCol = True
        Me.grdAtt.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Heavy
        Me.grdAtt.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdAtt.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.grdAtt.Name = "grdAtt"
        Me.grdAtt.Rows.Count = 1
        Me.grdAtt.Rows.DefaultSize = 18
        Me.grdAtt.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ColumnRange
        Me.grdAtt.StyleInfo = resources.GetString("grdAtt.StyleInfo")
        Me.grdAtt.Tree.Column = 0
        Me.grdAtt.Tree.Indent = 20
        Me.grdAtt.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'MyIconImageList1
        '
        '
        'BrowseUA
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.sc)
        Me.Name = "BrowseUA"
        Me.cms.ResumeLayout(False)
        Me.sc.Panel1.ResumeLayout(False)
        Me.sc.Panel2.ResumeLayout(False)
        CType(Me.sc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sc.ResumeLayout(False)
        CType(Me.grdAtt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TV As Landador.Controlli.TreeViewEx
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsAggiorna As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MyIconImageList1 As Landador.ImageList.MyIconImageList
    Friend WithEvents cmsCall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsAggiungiTutte As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sc As System.Windows.Forms.SplitContainer
    Friend WithEvents grdAtt As C1.Win.C1FlexGrid.C1FlexGrid

End Class
End Namespace
