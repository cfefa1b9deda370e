<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropSottoscrizione
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropSottoscrizione))
        Me.gbProperty = New Landador.Controlli.GroupBoxEx()
        Me.lblBufferTimeUdm = New System.Windows.Forms.Label()
        Me.txtNome = New Landador.Controlli.RegExTextBox2()
        Me.lblMaxSize = New System.Windows.Forms.Label()
        Me.txtMaxSize = New Landador.Controlli.RegExTextBox2()
        Me.lblBufferTime = New System.Windows.Forms.Label()
        Me.txtBufferTime = New Landador.Controlli.RegExTextBox2()
        Me.lblClientHandle = New System.Windows.Forms.Label()
        Me.lblClientHandleLbl = New System.Windows.Forms.Label()
        Me.lblNome = New System.Windows.Forms.Label()
        Me.gbFiltri = New Landador.Controlli.GroupBoxEx()
        Me.chkConditionEvents = New System.Windows.Forms.CheckBox()
        Me.lblConditionEvents = New System.Windows.Forms.Label()
        Me.chkTrackingEvents = New System.Windows.Forms.CheckBox()
        Me.lblTrackingEvents = New System.Windows.Forms.Label()
        Me.chkSimpleEvent = New System.Windows.Forms.CheckBox()
        Me.lblSimpleEvents = New System.Windows.Forms.Label()
        Me.txtLowSeverity = New System.Windows.Forms.NumericUpDown()
        Me.txtHighSeverity = New System.Windows.Forms.NumericUpDown()
        Me.lblLowSeverity = New System.Windows.Forms.Label()
        Me.lblHighSeverity = New System.Windows.Forms.Label()
        Me.gbCategorie = New Landador.Controlli.GroupBoxEx()
        Me.grdCategory = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsCategory = New System.Windows.Forms.BindingSource(Me.components)
        Me.gbArea = New Landador.Controlli.GroupBoxEx()
        Me.tvAreasSources = New System.Windows.Forms.TreeView()
        Me.mIcone = New System.Windows.Forms.ImageList(Me.components)
        Me.gbCondizioni = New Landador.Controlli.GroupBoxEx()
        Me.grdConditions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsCondition = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnAggiorna = New Landador.Controlli.ButtonEx2()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.gbProperty.SuspendLayout()
        Me.gbFiltri.SuspendLayout()
        CType(Me.txtLowSeverity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHighSeverity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCategorie.SuspendLayout()
        CType(Me.grdCategory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsCategory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbArea.SuspendLayout()
        Me.gbCondizioni.SuspendLayout()
        CType(Me.grdConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsCondition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbProperty
        '
        Me.gbProperty.Controls.Add(Me.lblBufferTimeUdm)
        Me.gbProperty.Controls.Add(Me.txtNome)
        Me.gbProperty.Controls.Add(Me.lblMaxSize)
        Me.gbProperty.Controls.Add(Me.txtMaxSize)
        Me.gbProperty.Controls.Add(Me.lblBufferTime)
        Me.gbProperty.Controls.Add(Me.txtBufferTime)
        Me.gbProperty.Controls.Add(Me.lblClientHandle)
        Me.gbProperty.Controls.Add(Me.lblClientHandleLbl)
        Me.gbProperty.Controls.Add(Me.lblNome)
        resources.ApplyResources(Me.gbProperty, "gbProperty")
        Me.gbProperty.Name = "gbProperty"
        Me.gbProperty.TabStop = False
        '
        'lblBufferTimeUdm
        '
        resources.ApplyResources(Me.lblBufferTimeUdm, "lblBufferTimeUdm")
        Me.lblBufferTimeUdm.Name = "lblBufferTimeUdm"
        '
        'txtNome
        '
        Me.txtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNome, "txtNome")
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Pattern = "^((\w{1,32}))$"
        Me.txtNome.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.RegularString
        Me.txtNome.RegExType = Landador.RegularExpressions.RegExp.Patterns.RegularString
        '
        'lblMaxSize
        '
        resources.ApplyResources(Me.lblMaxSize, "lblMaxSize")
        Me.lblMaxSize.Name = "lblMaxSize"
        '
        'txtMaxSize
        '
        Me.txtMaxSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtMaxSize, "txtMaxSize")
        Me.txtMaxSize.MaxValue = "100000"
        Me.txtMaxSize.MinValue = "0"
        Me.txtMaxSize.Name = "txtMaxSize"
        Me.txtMaxSize.Pattern = "^((-?[0-9]+))$"
        Me.txtMaxSize.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.PostiveInteger
        Me.txtMaxSize.RegExType = Landador.RegularExpressions.RegExp.Patterns.PostiveInteger
        '
        'lblBufferTime
        '
        resources.ApplyResources(Me.lblBufferTime, "lblBufferTime")
        Me.lblBufferTime.Name = "lblBufferTime"
        '
        'txtBufferTime
        '
        Me.txtBufferTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtBufferTime, "txtBufferTime")
        Me.txtBufferTime.MaxValue = "1000000"
        Me.txtBufferTime.MinValue = "0"
        Me.txtBufferTime.Name = "txtBufferTime"
        Me.txtBufferTime.Pattern = "^((-?[0-9]+))$"
        Me.txtBufferTime.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.PostiveInteger
        Me.txtBufferTime.RegExType = Landador.RegularExpressions.RegExp.Patterns.PostiveInteger
        '
        'lblClientHandle
        '
        Me.lblClientHandle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblClientHandle, "lblClientHandle")
        Me.lblClientHandle.Name = "lblClientHandle"
        '
        'lblClientHandleLbl
        '
        resources.ApplyResources(Me.lblClientHandleLbl, "lblClientHandleLbl")
        Me.lblClientHandleLbl.Name = "lblClientHandleLbl"
        '
        'lblNome
        '
        resources.ApplyResources(Me.lblNome, "lblNome")
        Me.lblNome.Name = "lblNome"
        '
        'gbFiltri
        '
        Me.gbFiltri.Controls.Add(Me.chkConditionEvents)
        Me.gbFiltri.Controls.Add(Me.lblConditionEvents)
        Me.gbFiltri.Controls.Add(Me.chkTrackingEvents)
        Me.gbFiltri.Controls.Add(Me.lblTrackingEvents)
        Me.gbFiltri.Controls.Add(Me.chkSimpleEvent)
        Me.gbFiltri.Controls.Add(Me.lblSimpleEvents)
        Me.gbFiltri.Controls.Add(Me.txtLowSeverity)
        Me.gbFiltri.Controls.Add(Me.txtHighSeverity)
        Me.gbFiltri.Controls.Add(Me.lblLowSeverity)
        Me.gbFiltri.Controls.Add(Me.lblHighSeverity)
        resources.ApplyResources(Me.gbFiltri, "gbFiltri")
        Me.gbFiltri.Name = "gbFiltri"
        Me.gbFiltri.TabStop = False
        '
        'chkConditionEvents
        '
        resources.ApplyResources(Me.chkConditionEvents, "chkConditionEvents")
        Me.chkConditionEvents.Name = "chkConditionEvents"
        '
        'lblConditionEvents
        '
        resources.ApplyResources(Me.lblConditionEvents, "lblConditionEvents")
        Me.lblConditionEvents.Name = "lblConditionEvents"
        '
        'chkTrackingEvents
        '
        resources.ApplyResources(Me.chkTrackingEvents, "chkTrackingEvents")
        Me.chkTrackingEvents.Name = "chkTrackingEvents"
        '
        'lblTrackingEvents
        '
        resources.ApplyResources(Me.lblTrackingEvents, "lblTrackingEvents")
        Me.lblTrackingEvents.Name = "lblTrackingEvents"
        '
        'chkSimpleEvent
        '
        resources.ApplyResources(Me.chkSimpleEvent, "chkSimpleEvent")
        Me.chkSimpleEvent.Name = "chkSimpleEvent"
        '
        'lblSimpleEvents
        '
        resources.ApplyResources(Me.lblSimpleEvents, "lblSimpleEvents")
        Me.lblSimpleEvents.Name = "lblSimpleEvents"
        '
        'txtLowSeverity
        '
        resources.ApplyResources(Me.txtLowSeverity, "txtLowSeverity")
        Me.txtLowSeverity.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtLowSeverity.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtLowSeverity.Name = "txtLowSeverity"
        Me.txtLowSeverity.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtHighSeverity
        '
        resources.ApplyResources(Me.txtHighSeverity, "txtHighSeverity")
        Me.txtHighSeverity.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtHighSeverity.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtHighSeverity.Name = "txtHighSeverity"
        Me.txtHighSeverity.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblLowSeverity
        '
        resources.ApplyResources(Me.lblLowSeverity, "lblLowSeverity")
        Me.lblLowSeverity.Name = "lblLowSeverity"
        '
        'lblHighSeverity
        '
        resources.ApplyResources(Me.lblHighSeverity, "lblHighSeverity")
        Me.lblHighSeverity.Name = "lblHighSeverity"
        '
        'gbCategorie
        '
        Me.gbCategorie.Controls.Add(Me.grdCategory)
        resources.ApplyResources(Me.gbCategorie, "gbCategorie")
        Me.gbCategorie.Name = "gbCategorie"
        Me.gbCategorie.TabStop = False
        '
        'grdCategory
        '
        Me.grdCategory.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdCategory.AutoGenerateColumns = False
        resources.ApplyResources(Me.grdCategory, "grdCategory")
        Me.grdCategory.DataSource = Me.bsCategory
        Me.grdCategory.ExtendLastCol = True
        Me.grdCategory.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdCategory.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.grdCategory.Name = "grdCategory"
        Me.grdCategory.Rows.Count = 1
        Me.grdCategory.Rows.DefaultSize = 18
        Me.grdCategory.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grdCategory.ShowCellLabels = True
        Me.grdCategory.StyleInfo = resources.GetString("grdCategory.StyleInfo")
        Me.grdCategory.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'bsCategory
        '
        Me.bsCategory.DataSource = GetType(Landador.OPC.AE.Category)
        '
        'gbArea
        '
        Me.gbArea.Controls.Add(Me.tvAreasSources)
        resources.ApplyResources(Me.gbArea, "gbArea")
        Me.gbArea.Name = "gbArea"
        Me.gbArea.TabStop = False
        '
        'tvAreasSources
        '
        Me.tvAreasSources.CheckBoxes = True
        resources.ApplyResources(Me.tvAreasSources, "tvAreasSources")
        Me.tvAreasSources.ItemHeight = 16
        Me.tvAreasSources.Name = "tvAreasSources"
        '
        'mIcone
        '
        Me.mIcone.ImageStream = CType(resources.GetObject("mIcone.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.mIcone.TransparentColor = System.Drawing.Color.Transparent
        Me.mIcone.Images.SetKeyName(0, "Source")
        Me.mIcone.Images.SetKeyName(1, "Area")
        Me.mIcone.Images.SetKeyName(2, "Quadrato Giallo2.ico")
        Me.mIcone.Images.SetKeyName(3, "Quadrato Rosso2.ico")
        '
        'gbCondizioni
        '
        resources.ApplyResources(Me.gbCondizioni, "gbCondizioni")
        Me.gbCondizioni.Controls.Add(Me.grdConditions)
        Me.gbCondizioni.Name = "gbCondizioni"
        Me.gbCondizioni.TabStop = False
        '
        'grdConditions
        '
        Me.grdConditions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdConditions.AllowEditing = False
        Me.grdConditions.AutoGenerateColumns = False
        resources.ApplyResources(Me.grdConditions, "grdConditions")
        Me.grdConditions.DataSource = Me.bsCondition
        Me.grdConditions.ExtendLastCol = True
        Me.grdConditions.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdConditions.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.grdConditions.Name = "grdConditions"
        Me.grdConditions.Rows.Count = 1
        Me.grdConditions.Rows.DefaultSize = 18
        Me.grdConditions.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grdConditions.ShowCellLabels = True
        Me.grdConditions.StyleInfo = resources.GetString("grdConditions.StyleInfo")
        Me.grdConditions.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'bsCondition
        '
        Me.bsCondition.DataSource = GetType(Landador.OPC.AE.Condition)
        '
        'btnAggiorna
        '
        resources.ApplyResources(Me.btnAggiorna, "btnAggiorna")
        Me.btnAggiorna.Name = "btnAggiorna"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'frmPropSottoscrizione
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.btnAggiorna)
        Me.Controls.Add(Me.gbCondizioni)
        Me.Controls.Add(Me.gbArea)
        Me.Controls.Add(Me.gbCategorie)
        Me.Controls.Add(Me.gbFiltri)
        Me.Controls.Add(Me.gbProperty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropSottoscrizione"
        Me.ShowInTaskbar = False
        Me.gbProperty.ResumeLayout(False)
        Me.gbProperty.PerformLayout()
        Me.gbFiltri.ResumeLayout(False)
        CType(Me.txtLowSeverity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHighSeverity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCategorie.ResumeLayout(False)
        CType(Me.grdCategory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsCategory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbArea.ResumeLayout(False)
        Me.gbCondizioni.ResumeLayout(False)
        CType(Me.grdConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsCondition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbProperty As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents lblClientHandleLbl As System.Windows.Forms.Label
    Friend WithEvents lblClientHandle As System.Windows.Forms.Label
    Friend WithEvents txtBufferTime As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblBufferTime As System.Windows.Forms.Label
    Friend WithEvents lblMaxSize As System.Windows.Forms.Label
    Friend WithEvents txtMaxSize As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblBufferTimeUdm As System.Windows.Forms.Label
    Friend WithEvents gbFiltri As Landador.Controlli.GroupBoxEx
    Private WithEvents chkConditionEvents As System.Windows.Forms.CheckBox
    Private WithEvents lblConditionEvents As System.Windows.Forms.Label
    Private WithEvents chkTrackingEvents As System.Windows.Forms.CheckBox
    Private WithEvents lblTrackingEvents As System.Windows.Forms.Label
    Private WithEvents chkSimpleEvent As System.Windows.Forms.CheckBox
    Private WithEvents lblSimpleEvents As System.Windows.Forms.Label
    Private WithEvents txtLowSeverity As System.Windows.Forms.NumericUpDown
    Private WithEvents txtHighSeverity As System.Windows.Forms.NumericUpDown
    Private WithEvents lblLowSeverity As System.Windows.Forms.Label
    Private WithEvents lblHighSeverity As System.Windows.Forms.Label
    Friend WithEvents gbCategorie As Landador.Controlli.GroupBoxEx
    Friend WithEvents grdCategory As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsCategory As System.Windows.Forms.BindingSource
    Friend WithEvents gbArea As Landador.Controlli.GroupBoxEx
    Friend WithEvents mIcone As System.Windows.Forms.ImageList
    Friend WithEvents tvAreasSources As System.Windows.Forms.TreeView
    Friend WithEvents gbCondizioni As Landador.Controlli.GroupBoxEx
    Friend WithEvents grdConditions As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsCondition As System.Windows.Forms.BindingSource
    Friend WithEvents btnAggiorna As Landador.Controlli.ButtonEx2
    Friend WithEvents txtNome As Landador.Controlli.RegExTextBox2
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
End Class
