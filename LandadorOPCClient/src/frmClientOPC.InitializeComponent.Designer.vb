Partial Class frmClientOPC
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClientOPC))
        Me.Timer1Secondo = New System.Windows.Forms.Timer(Me.components)
        Me.pnlSX = New System.Windows.Forms.Panel()
        Me.pnlSX2 = New System.Windows.Forms.Panel()
        Me.tvConnessioni = New Controlli.TreeViewEx()
        Me.cmsTV = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsTVSyncRead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVAsyncRead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsTVAvvia = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVAvvia2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVConnetti = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVConnetti2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVFerma = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsTVElimina = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilImmagini = New System.Windows.Forms.ImageList(Me.components)
        Me.Splitter = New System.Windows.Forms.Splitter()
        Me.pnlDX = New System.Windows.Forms.Panel()
        Me.TabControl = New Landador.Controlli.TabControlEx()
        Me.tpOPCServer = New System.Windows.Forms.TabPage()
        Me.NetBrowse = New OPC.Controlli.OPCNetBrowse()
        Me.cmsNetBrowse = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsNetBrowseRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.tpBrowsing = New System.Windows.Forms.TabPage()
        Me.ctlBrowseAE = New OPC.Controlli.OPCBrowseAE()
        Me.ctlBrowseDA = New OPC.Controlli.OPCBrowseDA()
        Me.cmsOPCBrowse = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsOPCBrowseTutte = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOPCBrowseTuttoIlRamo = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOPCBrowseSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsOPCBrowseRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.tpItemDA = New System.Windows.Forms.TabPage()
        Me.gridItemDA = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsListGridItem = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpEventi = New System.Windows.Forms.TabPage()
        Me.grdEventi = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsEventiAE = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsEventiAECancella = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsEventiAECancellaTutti = New System.Windows.Forms.ToolStripMenuItem()
        Me.bsEventNotification = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpConditions = New System.Windows.Forms.TabPage()
        Me.grdConditions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsCondAE = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsCondAERefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCondAEAck = New System.Windows.Forms.ToolStripMenuItem()
        Me.bsCondition = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpErrori = New System.Windows.Forms.TabPage()
        Me.ctlLogger = New McLog.LoggerControl()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CultureManager1 = New Utils.CultureManager(Me.components)
        Me.ss = New System.Windows.Forms.StatusStrip()
        Me.slVer = New System.Windows.Forms.ToolStripStatusLabel()
        Me.slSimulation = New System.Windows.Forms.ToolStripStatusLabel()
        Me.slData = New System.Windows.Forms.ToolStripStatusLabel()
        Me.slOra = New System.Windows.Forms.ToolStripStatusLabel()
        Me.mnuStrip = New System.Windows.Forms.MenuStrip()
        Me.msFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.msFileNuovo = New System.Windows.Forms.ToolStripMenuItem()
        Me.msFileApri = New System.Windows.Forms.ToolStripMenuItem()
        Me.msFileSalva = New System.Windows.Forms.ToolStripMenuItem()
        Me.msFileSalvaConNome = New System.Windows.Forms.ToolStripMenuItem()
        Me.msFileSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msFileProgettiRecenti = New System.Windows.Forms.ToolStripMenuItem()
        Me.msFileSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.msFileEsci = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaAddServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaAddGruppo = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaAddItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaAddSubscription = New System.Windows.Forms.ToolStripMenuItem()
        Me.msEditSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msModificaElimina = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaProprietà = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessione = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneAvvia = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneAvvia2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneConnetti = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneConnetti2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneFerma = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumenti = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiOpzioni = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiOpzioniLogger = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msStrumentiTopMost = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.msStrumentiItaliano = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiInglese = New System.Windows.Forms.ToolStripMenuItem()
        Me.msAiuto = New System.Windows.Forms.ToolStripMenuItem()
        Me.msAiutoGuida = New System.Windows.Forms.ToolStripMenuItem()
        Me.msAiutoSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msAiutoUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.msAiutoAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ts = New System.Windows.Forms.ToolStrip()
        Me.tsNuovo = New System.Windows.Forms.ToolStripButton()
        Me.tsApri = New System.Windows.Forms.ToolStripButton()
        Me.tsSalva = New System.Windows.Forms.ToolStripButton()
        Me.tsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsProperty = New System.Windows.Forms.ToolStripButton()
        Me.tsElimina = New System.Windows.Forms.ToolStripButton()
        Me.tsSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsAvvia = New System.Windows.Forms.ToolStripButton()
        Me.tsAvvia2 = New System.Windows.Forms.ToolStripButton()
        Me.tsConnetti = New System.Windows.Forms.ToolStripButton()
        Me.tsConnetti2 = New System.Windows.Forms.ToolStripButton()
        Me.tsFerma = New System.Windows.Forms.ToolStripButton()
        Me.tsSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsEsci = New System.Windows.Forms.ToolStripButton()
        Me.MyImageList1 = New Landador.Controlli.MyIconImageList()
        Me.pnlSX.SuspendLayout()
        Me.pnlSX2.SuspendLayout()
        Me.cmsTV.SuspendLayout()
        Me.pnlDX.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.tpOPCServer.SuspendLayout()
        Me.cmsNetBrowse.SuspendLayout()
        Me.tpBrowsing.SuspendLayout()
        Me.cmsOPCBrowse.SuspendLayout()
        Me.tpItemDA.SuspendLayout()
        CType(Me.gridItemDA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsListGridItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpEventi.SuspendLayout()
        CType(Me.grdEventi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsEventiAE.SuspendLayout()
        CType(Me.bsEventNotification, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConditions.SuspendLayout()
        CType(Me.grdConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCondAE.SuspendLayout()
        CType(Me.bsCondition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpErrori.SuspendLayout()
        Me.ss.SuspendLayout()
        Me.mnuStrip.SuspendLayout()
        Me.ts.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1Secondo
        '
        Me.Timer1Secondo.Enabled = True
        Me.Timer1Secondo.Interval = 1000
        '
        'pnlSX
        '
        Me.pnlSX.Controls.Add(Me.pnlSX2)
        resources.ApplyResources(Me.pnlSX, "pnlSX")
        Me.pnlSX.Name = "pnlSX"
        '
        'pnlSX2
        '
        Me.pnlSX2.Controls.Add(Me.tvConnessioni)
        resources.ApplyResources(Me.pnlSX2, "pnlSX2")
        Me.pnlSX2.Name = "pnlSX2"
        '
        'tvConnessioni
        '
        resources.ApplyResources(Me.tvConnessioni, "tvConnessioni")
        Me.tvConnessioni.ContextMenuStrip = Me.cmsTV
        Me.tvConnessioni.ItemHeight = 16
        Me.tvConnessioni.Name = "tvConnessioni"
        Me.MyImageList1.SetImageList(Me.cmsTV, CType(resources.GetObject("cmsTV.ImageList"), Boolean))
        '
        'cmsTV
        '
        Me.cmsTV.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsTVSyncRead, Me.cmsTVAsyncRead, Me.cmsTVRefresh, Me.cmsTVSep1, Me.cmsTVAvvia, Me.cmsTVAvvia2, Me.cmsTVConnetti, Me.cmsTVConnetti2, Me.cmsTVFerma, Me.cmsTVSep2, Me.cmsTVElimina, Me.cmsTVProperty})
        Me.cmsTV.Name = "cmsTV"
        resources.ApplyResources(Me.cmsTV, "cmsTV")
        '
        'cmsTVSyncRead
        '
        Me.cmsTVSyncRead.Name = "cmsTVSyncRead"
        resources.ApplyResources(Me.cmsTVSyncRead, "cmsTVSyncRead")
        '
        'cmsTVAsyncRead
        '
        Me.cmsTVAsyncRead.Name = "cmsTVAsyncRead"
        resources.ApplyResources(Me.cmsTVAsyncRead, "cmsTVAsyncRead")
        '
        'cmsTVRefresh
        '
        resources.ApplyResources(Me.cmsTVRefresh, "cmsTVRefresh")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVRefresh, resources.GetString("cmsTVRefresh.ImageKeyTSI"))
        Me.cmsTVRefresh.Name = "cmsTVRefresh"
        '
        'cmsTVSep1
        '
        Me.cmsTVSep1.Name = "cmsTVSep1"
        resources.ApplyResources(Me.cmsTVSep1, "cmsTVSep1")
        '
        'cmsTVAvvia
        '
        resources.ApplyResources(Me.cmsTVAvvia, "cmsTVAvvia")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVAvvia, resources.GetString("cmsTVAvvia.ImageKeyTSI"))
        Me.cmsTVAvvia.Name = "cmsTVAvvia"
        '
        'cmsTVAvvia2
        '
        resources.ApplyResources(Me.cmsTVAvvia2, "cmsTVAvvia2")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVAvvia2, resources.GetString("cmsTVAvvia2.ImageKeyTSI"))
        Me.cmsTVAvvia2.Name = "cmsTVAvvia2"
        '
        'cmsTVConnetti
        '
        resources.ApplyResources(Me.cmsTVConnetti, "cmsTVConnetti")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVConnetti, resources.GetString("cmsTVConnetti.ImageKeyTSI"))
        Me.cmsTVConnetti.Name = "cmsTVConnetti"
        '
        'cmsTVConnetti2
        '
        resources.ApplyResources(Me.cmsTVConnetti2, "cmsTVConnetti2")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVConnetti2, resources.GetString("cmsTVConnetti2.ImageKeyTSI"))
        Me.cmsTVConnetti2.Name = "cmsTVConnetti2"
        '
        'cmsTVFerma
        '
        resources.ApplyResources(Me.cmsTVFerma, "cmsTVFerma")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVFerma, resources.GetString("cmsTVFerma.ImageKeyTSI"))
        Me.cmsTVFerma.Name = "cmsTVFerma"
        '
        'cmsTVSep2
        '
        Me.cmsTVSep2.Name = "cmsTVSep2"
        resources.ApplyResources(Me.cmsTVSep2, "cmsTVSep2")
        '
        'cmsTVElimina
        '
        resources.ApplyResources(Me.cmsTVElimina, "cmsTVElimina")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVElimina, resources.GetString("cmsTVElimina.ImageKeyTSI"))
        Me.cmsTVElimina.Name = "cmsTVElimina"
        '
        'cmsTVProperty
        '
        resources.ApplyResources(Me.cmsTVProperty, "cmsTVProperty")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsTVProperty, resources.GetString("cmsTVProperty.ImageKeyTSI"))
        Me.cmsTVProperty.Name = "cmsTVProperty"
        '
        'ilImmagini
        '
        Me.ilImmagini.ImageStream = CType(resources.GetObject("ilImmagini.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilImmagini.TransparentColor = System.Drawing.Color.Transparent
        Me.ilImmagini.Images.SetKeyName(0, "Quadrato Blu2.ico")
        Me.ilImmagini.Images.SetKeyName(1, "Quadrato Giallo2.ico")
        Me.ilImmagini.Images.SetKeyName(2, "Quadrato Rosso2.ico")
        Me.ilImmagini.Images.SetKeyName(3, "Quadrato Verde2.ico")
        Me.ilImmagini.Images.SetKeyName(4, "CerchioGialloRosso")
        Me.ilImmagini.Images.SetKeyName(5, "CerchioVerdeRosso")
        Me.ilImmagini.Images.SetKeyName(6, "CerchioBlu")
        Me.ilImmagini.Images.SetKeyName(7, "CerchioGiallo")
        Me.ilImmagini.Images.SetKeyName(8, "CerchioRosso")
        Me.ilImmagini.Images.SetKeyName(9, "CerchioVerde")
        '
        'Splitter
        '
        resources.ApplyResources(Me.Splitter, "Splitter")
        Me.Splitter.Name = "Splitter"
        Me.Splitter.TabStop = False
        '
        'pnlDX
        '
        Me.pnlDX.Controls.Add(Me.TabControl)
        resources.ApplyResources(Me.pnlDX, "pnlDX")
        Me.pnlDX.Name = "pnlDX"
        '
        'TabControl
        '
        Me.TabControl.Bevel = True
        Me.TabControl.Controls.Add(Me.tpOPCServer)
        Me.TabControl.Controls.Add(Me.tpBrowsing)
        Me.TabControl.Controls.Add(Me.tpItemDA)
        Me.TabControl.Controls.Add(Me.tpEventi)
        Me.TabControl.Controls.Add(Me.tpConditions)
        Me.TabControl.Controls.Add(Me.tpErrori)
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.MyImageList1.SetImageList(Me.TabControl, CType(resources.GetObject("TabControl.ImageList"), Boolean))
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.TabColorDarker = True
        Me.TabControl.UseBackColorBehindTabs = True
        '
        'tpOPCServer
        '
        Me.tpOPCServer.Controls.Add(Me.NetBrowse)
        resources.ApplyResources(Me.tpOPCServer, "tpOPCServer")
        Me.tpOPCServer.Name = "tpOPCServer"
        '
        'NetBrowse
        '
        Me.NetBrowse.ContextMenuStrip = Me.cmsNetBrowse
        resources.ApplyResources(Me.NetBrowse, "NetBrowse")
        Me.NetBrowse.Name = "NetBrowse"
        Me.MyImageList1.SetImageList(Me.cmsNetBrowse, CType(resources.GetObject("cmsNetBrowse.ImageList"), Boolean))
        '
        'cmsNetBrowse
        '
        Me.cmsNetBrowse.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsNetBrowseRefresh})
        Me.cmsNetBrowse.Name = "cmsTV"
        resources.ApplyResources(Me.cmsNetBrowse, "cmsNetBrowse")
        '
        'cmsNetBrowseRefresh
        '
        resources.ApplyResources(Me.cmsNetBrowseRefresh, "cmsNetBrowseRefresh")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsNetBrowseRefresh, resources.GetString("cmsNetBrowseRefresh.ImageKeyTSI"))
        Me.cmsNetBrowseRefresh.Name = "cmsNetBrowseRefresh"
        '
        'tpBrowsing
        '
        Me.tpBrowsing.Controls.Add(Me.ctlBrowseAE)
        Me.tpBrowsing.Controls.Add(Me.ctlBrowseDA)
        resources.ApplyResources(Me.tpBrowsing, "tpBrowsing")
        Me.tpBrowsing.Name = "tpBrowsing"
        '
        'ctlBrowseAE
        '
        resources.ApplyResources(Me.ctlBrowseAE, "ctlBrowseAE")
        Me.ctlBrowseAE.Name = "ctlBrowseAE"
        '
        'ctlBrowseDA
        '
        Me.ctlBrowseDA.ContextMenuStrip = Me.cmsOPCBrowse
        resources.ApplyResources(Me.ctlBrowseDA, "ctlBrowseDA")
        Me.ctlBrowseDA.Name = "ctlBrowseDA"
        Me.MyImageList1.SetImageList(Me.cmsOPCBrowse, CType(resources.GetObject("cmsOPCBrowse.ImageList"), Boolean))
        '
        'cmsOPCBrowse
        '
        Me.cmsOPCBrowse.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsOPCBrowseTutte, Me.cmsOPCBrowseTuttoIlRamo, Me.cmsOPCBrowseSep1, Me.cmsOPCBrowseRefresh})
        Me.cmsOPCBrowse.Name = "cmsTV"
        resources.ApplyResources(Me.cmsOPCBrowse, "cmsOPCBrowse")
        '
        'cmsOPCBrowseTutte
        '
        resources.ApplyResources(Me.cmsOPCBrowseTutte, "cmsOPCBrowseTutte")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsOPCBrowseTutte, resources.GetString("cmsOPCBrowseTutte.ImageKeyTSI"))
        Me.cmsOPCBrowseTutte.Name = "cmsOPCBrowseTutte"
        '
        'cmsOPCBrowseTuttoIlRamo
        '
        resources.ApplyResources(Me.cmsOPCBrowseTuttoIlRamo, "cmsOPCBrowseTuttoIlRamo")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsOPCBrowseTuttoIlRamo, resources.GetString("cmsOPCBrowseTuttoIlRamo.ImageKeyTSI"))
        Me.cmsOPCBrowseTuttoIlRamo.Name = "cmsOPCBrowseTuttoIlRamo"
        '
        'cmsOPCBrowseSep1
        '
        Me.cmsOPCBrowseSep1.Name = "cmsOPCBrowseSep1"
        resources.ApplyResources(Me.cmsOPCBrowseSep1, "cmsOPCBrowseSep1")
        '
        'cmsOPCBrowseRefresh
        '
        resources.ApplyResources(Me.cmsOPCBrowseRefresh, "cmsOPCBrowseRefresh")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsOPCBrowseRefresh, resources.GetString("cmsOPCBrowseRefresh.ImageKeyTSI"))
        Me.cmsOPCBrowseRefresh.Name = "cmsOPCBrowseRefresh"
        '
        'tpItemDA
        '
        Me.tpItemDA.Controls.Add(Me.gridItemDA)
        resources.ApplyResources(Me.tpItemDA, "tpItemDA")
        Me.tpItemDA.Name = "tpItemDA"
        '
        'gridItemDA
        '
        Me.gridItemDA.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridItemDA.AutoGenerateColumns = False
        Me.gridItemDA.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        resources.ApplyResources(Me.gridItemDA, "gridItemDA")
        Me.gridItemDA.ContextMenuStrip = Me.cmsTV
        Me.gridItemDA.DataSource = Me.bsListGridItem
        Me.gridItemDA.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.gridItemDA.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.gridItemDA.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.gridItemDA.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.gridItemDA.Name = "gridItemDA"
        Me.gridItemDA.Rows.Count = 1
        Me.gridItemDA.Rows.DefaultSize = 18
        Me.gridItemDA.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridItemDA.ShowCellLabels = True
        Me.gridItemDA.StyleInfo = resources.GetString("gridItemDA.StyleInfo")
        Me.gridItemDA.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'bsListGridItem
        '
        Me.bsListGridItem.DataSource = GetType(ListGridItem)
        '
        'tpEventi
        '
        Me.tpEventi.Controls.Add(Me.grdEventi)
        resources.ApplyResources(Me.tpEventi, "tpEventi")
        Me.tpEventi.Name = "tpEventi"
        '
        'grdEventi
        '
        Me.grdEventi.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdEventi.AllowEditing = False
        Me.grdEventi.AutoGenerateColumns = False
        Me.grdEventi.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        resources.ApplyResources(Me.grdEventi, "grdEventi")
        Me.grdEventi.ContextMenuStrip = Me.cmsEventiAE
        Me.grdEventi.DataSource = Me.bsEventNotification
        Me.grdEventi.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.grdEventi.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.grdEventi.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdEventi.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.grdEventi.Name = "grdEventi"
        Me.grdEventi.Rows.Count = 1
        Me.grdEventi.Rows.DefaultSize = 18
        Me.grdEventi.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grdEventi.ShowCellLabels = True
        Me.grdEventi.StyleInfo = resources.GetString("grdEventi.StyleInfo")
        Me.grdEventi.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'cmsEventiAE
        '
        Me.MyImageList1.SetImageList(Me.cmsEventiAE, CType(resources.GetObject("cmsEventiAE.ImageList"), Boolean))
        Me.cmsEventiAE.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsEventiAECancella, Me.cmsEventiAECancellaTutti})
        Me.cmsEventiAE.Name = "cmsTV"
        resources.ApplyResources(Me.cmsEventiAE, "cmsEventiAE")
        '
        'cmsEventiAECancella
        '
        resources.ApplyResources(Me.cmsEventiAECancella, "cmsEventiAECancella")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsEventiAECancella, resources.GetString("cmsEventiAECancella.ImageKeyTSI"))
        Me.cmsEventiAECancella.Name = "cmsEventiAECancella"
        '
        'cmsEventiAECancellaTutti
        '
        resources.ApplyResources(Me.cmsEventiAECancellaTutti, "cmsEventiAECancellaTutti")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsEventiAECancellaTutti, resources.GetString("cmsEventiAECancellaTutti.ImageKeyTSI"))
        Me.cmsEventiAECancellaTutti.Name = "cmsEventiAECancellaTutti"
        '
        'bsEventNotification
        '
        Me.bsEventNotification.DataSource = GetType(OPC.AE.EventNotification)
        '
        'tpConditions
        '
        Me.tpConditions.Controls.Add(Me.grdConditions)
        resources.ApplyResources(Me.tpConditions, "tpConditions")
        Me.tpConditions.Name = "tpConditions"
        '
        'grdConditions
        '
        Me.grdConditions.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdConditions.AllowEditing = False
        Me.grdConditions.AutoGenerateColumns = False
        Me.grdConditions.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        resources.ApplyResources(Me.grdConditions, "grdConditions")
        Me.grdConditions.ContextMenuStrip = Me.cmsCondAE
        Me.grdConditions.DataSource = Me.bsCondition
        Me.grdConditions.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.grdConditions.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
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
        'cmsCondAE
        '
        Me.MyImageList1.SetImageList(Me.cmsCondAE, CType(resources.GetObject("cmsCondAE.ImageList"), Boolean))
        Me.cmsCondAE.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsCondAERefresh, Me.cmsCondAEAck})
        Me.cmsCondAE.Name = "cmsTV"
        resources.ApplyResources(Me.cmsCondAE, "cmsCondAE")
        '
        'cmsCondAERefresh
        '
        resources.ApplyResources(Me.cmsCondAERefresh, "cmsCondAERefresh")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsCondAERefresh, resources.GetString("cmsCondAERefresh.ImageKeyTSI"))
        Me.cmsCondAERefresh.Name = "cmsCondAERefresh"
        '
        'cmsCondAEAck
        '
        Me.cmsCondAEAck.Name = "cmsCondAEAck"
        resources.ApplyResources(Me.cmsCondAEAck, "cmsCondAEAck")
        '
        'bsCondition
        '
        Me.bsCondition.DataSource = GetType(OPC.AE.Condition)
        '
        'tpErrori
        '
        Me.tpErrori.Controls.Add(Me.ctlLogger)
        resources.ApplyResources(Me.tpErrori, "tpErrori")
        Me.tpErrori.Name = "tpErrori"
        '
        'ctlLogger
        '
        resources.ApplyResources(Me.ctlLogger, "ctlLogger")
        Me.ctlLogger.Name = "ctlLogger"
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'CultureManager1
        '
        Me.CultureManager1.ExcludeProperties.Add("ColumnInfo")
        Me.CultureManager1.ManagedControl = Me
        '
        'ss
        '
        Me.ss.BackColor = System.Drawing.SystemColors.Control
        Me.ss.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.MyImageList1.SetImageList(Me.ss, CType(resources.GetObject("ss.ImageList"), Boolean))
        Me.ss.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.slVer, Me.slSimulation, Me.slData, Me.slOra})
        resources.ApplyResources(Me.ss, "ss")
        Me.ss.Name = "ss"
        Me.ss.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        '
        'slVer
        '
        resources.ApplyResources(Me.slVer, "slVer")
        Me.slVer.Margin = New System.Windows.Forms.Padding(0, 1, 0, 2)
        Me.slVer.Name = "slVer"
        '
        'slSimulation
        '
        resources.ApplyResources(Me.slSimulation, "slSimulation")
        Me.slSimulation.ForeColor = System.Drawing.Color.Red
        Me.slSimulation.Margin = New System.Windows.Forms.Padding(0, 1, 0, 2)
        Me.slSimulation.Name = "slSimulation"
        Me.slSimulation.Spring = True
        '
        'slData
        '
        resources.ApplyResources(Me.slData, "slData")
        Me.slData.BackColor = System.Drawing.SystemColors.Window
        Me.slData.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.slData.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.slData.Margin = New System.Windows.Forms.Padding(0, 2, -2, 2)
        Me.slData.Name = "slData"
        '
        'slOra
        '
        resources.ApplyResources(Me.slOra, "slOra")
        Me.slOra.BackColor = System.Drawing.SystemColors.Window
        Me.slOra.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.slOra.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.slOra.Margin = New System.Windows.Forms.Padding(0, 2, 10, 2)
        Me.slOra.Name = "slOra"
        '
        'mnuStrip
        '
        Me.MyImageList1.SetImageList(Me.mnuStrip, CType(resources.GetObject("mnuStrip.ImageList"), Boolean))
        Me.mnuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msFile, Me.msModifica, Me.msSessione, Me.msStrumenti, Me.msAiuto})
        resources.ApplyResources(Me.mnuStrip, "mnuStrip")
        Me.mnuStrip.Name = "mnuStrip"
        '
        'msFile
        '
        Me.msFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msFileNuovo, Me.msFileApri, Me.msFileSalva, Me.msFileSalvaConNome, Me.msFileSep1, Me.msFileProgettiRecenti, Me.msFileSep2, Me.msFileEsci})
        Me.msFile.Name = "msFile"
        resources.ApplyResources(Me.msFile, "msFile")
        '
        'msFileNuovo
        '
        resources.ApplyResources(Me.msFileNuovo, "msFileNuovo")
        Me.MyImageList1.SetImageKeyTSI(Me.msFileNuovo, resources.GetString("msFileNuovo.ImageKeyTSI"))
        Me.msFileNuovo.Name = "msFileNuovo"
        '
        'msFileApri
        '
        resources.ApplyResources(Me.msFileApri, "msFileApri")
        Me.MyImageList1.SetImageKeyTSI(Me.msFileApri, resources.GetString("msFileApri.ImageKeyTSI"))
        Me.msFileApri.Name = "msFileApri"
        '
        'msFileSalva
        '
        resources.ApplyResources(Me.msFileSalva, "msFileSalva")
        Me.MyImageList1.SetImageKeyTSI(Me.msFileSalva, resources.GetString("msFileSalva.ImageKeyTSI"))
        Me.msFileSalva.Name = "msFileSalva"
        '
        'msFileSalvaConNome
        '
        resources.ApplyResources(Me.msFileSalvaConNome, "msFileSalvaConNome")
        Me.MyImageList1.SetImageKeyTSI(Me.msFileSalvaConNome, resources.GetString("msFileSalvaConNome.ImageKeyTSI"))
        Me.msFileSalvaConNome.Name = "msFileSalvaConNome"
        '
        'msFileSep1
        '
        Me.msFileSep1.Name = "msFileSep1"
        resources.ApplyResources(Me.msFileSep1, "msFileSep1")
        '
        'msFileProgettiRecenti
        '
        Me.msFileProgettiRecenti.Name = "msFileProgettiRecenti"
        resources.ApplyResources(Me.msFileProgettiRecenti, "msFileProgettiRecenti")
        '
        'msFileSep2
        '
        Me.msFileSep2.Name = "msFileSep2"
        resources.ApplyResources(Me.msFileSep2, "msFileSep2")
        '
        'msFileEsci
        '
        resources.ApplyResources(Me.msFileEsci, "msFileEsci")
        Me.MyImageList1.SetImageKeyTSI(Me.msFileEsci, resources.GetString("msFileEsci.ImageKeyTSI"))
        Me.msFileEsci.Name = "msFileEsci"
        '
        'msModifica
        '
        Me.msModifica.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msModificaAddServer, Me.msModificaAddGruppo, Me.msModificaAddItem, Me.msModificaAddSubscription, Me.msEditSep1, Me.msModificaElimina, Me.msModificaProprietà})
        Me.msModifica.Name = "msModifica"
        resources.ApplyResources(Me.msModifica, "msModifica")
        '
        'msModificaAddServer
        '
        resources.ApplyResources(Me.msModificaAddServer, "msModificaAddServer")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddServer, resources.GetString("msModificaAddServer.ImageKeyTSI"))
        Me.msModificaAddServer.Name = "msModificaAddServer"
        '
        'msModificaAddGruppo
        '
        resources.ApplyResources(Me.msModificaAddGruppo, "msModificaAddGruppo")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddGruppo, resources.GetString("msModificaAddGruppo.ImageKeyTSI"))
        Me.msModificaAddGruppo.Name = "msModificaAddGruppo"
        '
        'msModificaAddItem
        '
        resources.ApplyResources(Me.msModificaAddItem, "msModificaAddItem")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddItem, resources.GetString("msModificaAddItem.ImageKeyTSI"))
        Me.msModificaAddItem.Name = "msModificaAddItem"
        '
        'msModificaAddSubscription
        '
        resources.ApplyResources(Me.msModificaAddSubscription, "msModificaAddSubscription")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddSubscription, resources.GetString("msModificaAddSubscription.ImageKeyTSI"))
        Me.msModificaAddSubscription.Name = "msModificaAddSubscription"
        '
        'msEditSep1
        '
        Me.msEditSep1.Name = "msEditSep1"
        resources.ApplyResources(Me.msEditSep1, "msEditSep1")
        '
        'msModificaElimina
        '
        resources.ApplyResources(Me.msModificaElimina, "msModificaElimina")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaElimina, resources.GetString("msModificaElimina.ImageKeyTSI"))
        Me.msModificaElimina.Name = "msModificaElimina"
        '
        'msModificaProprietà
        '
        resources.ApplyResources(Me.msModificaProprietà, "msModificaProprietà")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaProprietà, resources.GetString("msModificaProprietà.ImageKeyTSI"))
        Me.msModificaProprietà.Name = "msModificaProprietà"
        '
        'msSessione
        '
        Me.msSessione.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msSessioneAvvia, Me.msSessioneAvvia2, Me.msSessioneConnetti, Me.msSessioneConnetti2, Me.msSessioneFerma})
        Me.msSessione.Name = "msSessione"
        resources.ApplyResources(Me.msSessione, "msSessione")
        '
        'msSessioneAvvia
        '
        resources.ApplyResources(Me.msSessioneAvvia, "msSessioneAvvia")
        Me.MyImageList1.SetImageKeyTSI(Me.msSessioneAvvia, resources.GetString("msSessioneAvvia.ImageKeyTSI"))
        Me.msSessioneAvvia.Name = "msSessioneAvvia"
        '
        'msSessioneAvvia2
        '
        resources.ApplyResources(Me.msSessioneAvvia2, "msSessioneAvvia2")
        Me.MyImageList1.SetImageKeyTSI(Me.msSessioneAvvia2, resources.GetString("msSessioneAvvia2.ImageKeyTSI"))
        Me.msSessioneAvvia2.Name = "msSessioneAvvia2"
        '
        'msSessioneConnetti
        '
        resources.ApplyResources(Me.msSessioneConnetti, "msSessioneConnetti")
        Me.MyImageList1.SetImageKeyTSI(Me.msSessioneConnetti, resources.GetString("msSessioneConnetti.ImageKeyTSI"))
        Me.msSessioneConnetti.Name = "msSessioneConnetti"
        '
        'msSessioneConnetti2
        '
        resources.ApplyResources(Me.msSessioneConnetti2, "msSessioneConnetti2")
        Me.MyImageList1.SetImageKeyTSI(Me.msSessioneConnetti2, resources.GetString("msSessioneConnetti2.ImageKeyTSI"))
        Me.msSessioneConnetti2.Name = "msSessioneConnetti2"
        '
        'msSessioneFerma
        '
        resources.ApplyResources(Me.msSessioneFerma, "msSessioneFerma")
        Me.MyImageList1.SetImageKeyTSI(Me.msSessioneFerma, resources.GetString("msSessioneFerma.ImageKeyTSI"))
        Me.msSessioneFerma.Name = "msSessioneFerma"
        '
        'msStrumenti
        '
        Me.msStrumenti.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msStrumentiOpzioni, Me.msStrumentiOpzioniLogger, Me.msStrumentiSep1, Me.msStrumentiTopMost, Me.msStrumentiSep2, Me.msStrumentiItaliano, Me.msStrumentiInglese})
        Me.msStrumenti.Name = "msStrumenti"
        resources.ApplyResources(Me.msStrumenti, "msStrumenti")
        '
        'msStrumentiOpzioni
        '
        resources.ApplyResources(Me.msStrumentiOpzioni, "msStrumentiOpzioni")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiOpzioni, resources.GetString("msStrumentiOpzioni.ImageKeyTSI"))
        Me.msStrumentiOpzioni.Name = "msStrumentiOpzioni"
        '
        'msStrumentiOpzioniLogger
        '
        resources.ApplyResources(Me.msStrumentiOpzioniLogger, "msStrumentiOpzioniLogger")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiOpzioniLogger, resources.GetString("msStrumentiOpzioniLogger.ImageKeyTSI"))
        Me.msStrumentiOpzioniLogger.Name = "msStrumentiOpzioniLogger"
        '
        'msStrumentiSep1
        '
        Me.msStrumentiSep1.Name = "msStrumentiSep1"
        resources.ApplyResources(Me.msStrumentiSep1, "msStrumentiSep1")
        '
        'msStrumentiTopMost
        '
        resources.ApplyResources(Me.msStrumentiTopMost, "msStrumentiTopMost")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiTopMost, resources.GetString("msStrumentiTopMost.ImageKeyTSI"))
        Me.msStrumentiTopMost.Name = "msStrumentiTopMost"
        '
        'msStrumentiSep2
        '
        Me.msStrumentiSep2.Name = "msStrumentiSep2"
        resources.ApplyResources(Me.msStrumentiSep2, "msStrumentiSep2")
        '
        'msStrumentiItaliano
        '
        resources.ApplyResources(Me.msStrumentiItaliano, "msStrumentiItaliano")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiItaliano, resources.GetString("msStrumentiItaliano.ImageKeyTSI"))
        Me.msStrumentiItaliano.Name = "msStrumentiItaliano"
        '
        'msStrumentiInglese
        '
        resources.ApplyResources(Me.msStrumentiInglese, "msStrumentiInglese")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiInglese, resources.GetString("msStrumentiInglese.ImageKeyTSI"))
        Me.msStrumentiInglese.Name = "msStrumentiInglese"
        '
        'msAiuto
        '
        Me.msAiuto.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msAiutoGuida, Me.msAiutoSep1, Me.msAiutoUpdate, Me.msAiutoAbout})
        Me.msAiuto.Name = "msAiuto"
        resources.ApplyResources(Me.msAiuto, "msAiuto")
        '
        'msAiutoGuida
        '
        Me.msAiutoGuida.Name = "msAiutoGuida"
        resources.ApplyResources(Me.msAiutoGuida, "msAiutoGuida")
        '
        'msAiutoSep1
        '
        Me.msAiutoSep1.Name = "msAiutoSep1"
        resources.ApplyResources(Me.msAiutoSep1, "msAiutoSep1")
        '
        'msAiutoUpdate
        '
        resources.ApplyResources(Me.msAiutoUpdate, "msAiutoUpdate")
        Me.MyImageList1.SetImageKeyTSI(Me.msAiutoUpdate, resources.GetString("msAiutoUpdate.ImageKeyTSI"))
        Me.msAiutoUpdate.Name = "msAiutoUpdate"
        '
        'msAiutoAbout
        '
        Me.msAiutoAbout.Name = "msAiutoAbout"
        resources.ApplyResources(Me.msAiutoAbout, "msAiutoAbout")
        '
        'ts
        '
        Me.ts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MyImageList1.SetImageList(Me.ts, CType(resources.GetObject("ts.ImageList"), Boolean))
        Me.ts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsNuovo, Me.tsApri, Me.tsSalva, Me.tsSep1, Me.tsProperty, Me.tsElimina, Me.tsSep2, Me.tsAvvia, Me.tsAvvia2, Me.tsConnetti, Me.tsConnetti2, Me.tsFerma, Me.tsSep3, Me.tsEsci})
        resources.ApplyResources(Me.ts, "ts")
        Me.ts.Name = "ts"
        '
        'tsNuovo
        '
        Me.tsNuovo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsNuovo, "tsNuovo")
        Me.MyImageList1.SetImageKeyTSI(Me.tsNuovo, resources.GetString("tsNuovo.ImageKeyTSI"))
        Me.tsNuovo.Name = "tsNuovo"
        '
        'tsApri
        '
        Me.tsApri.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsApri, "tsApri")
        Me.MyImageList1.SetImageKeyTSI(Me.tsApri, resources.GetString("tsApri.ImageKeyTSI"))
        Me.tsApri.Name = "tsApri"
        '
        'tsSalva
        '
        Me.tsSalva.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsSalva, "tsSalva")
        Me.MyImageList1.SetImageKeyTSI(Me.tsSalva, resources.GetString("tsSalva.ImageKeyTSI"))
        Me.tsSalva.Name = "tsSalva"
        '
        'tsSep1
        '
        Me.tsSep1.Name = "tsSep1"
        resources.ApplyResources(Me.tsSep1, "tsSep1")
        '
        'tsProperty
        '
        Me.tsProperty.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsProperty, "tsProperty")
        Me.MyImageList1.SetImageKeyTSI(Me.tsProperty, resources.GetString("tsProperty.ImageKeyTSI"))
        Me.tsProperty.Name = "tsProperty"
        '
        'tsElimina
        '
        Me.tsElimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsElimina, "tsElimina")
        Me.MyImageList1.SetImageKeyTSI(Me.tsElimina, resources.GetString("tsElimina.ImageKeyTSI"))
        Me.tsElimina.Name = "tsElimina"
        '
        'tsSep2
        '
        Me.tsSep2.Name = "tsSep2"
        resources.ApplyResources(Me.tsSep2, "tsSep2")
        '
        'tsAvvia
        '
        Me.tsAvvia.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsAvvia, "tsAvvia")
        Me.MyImageList1.SetImageKeyTSI(Me.tsAvvia, resources.GetString("tsAvvia.ImageKeyTSI"))
        Me.tsAvvia.Name = "tsAvvia"
        '
        'tsAvvia2
        '
        Me.tsAvvia2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsAvvia2, "tsAvvia2")
        Me.MyImageList1.SetImageKeyTSI(Me.tsAvvia2, resources.GetString("tsAvvia2.ImageKeyTSI"))
        Me.tsAvvia2.Name = "tsAvvia2"
        '
        'tsConnetti
        '
        Me.tsConnetti.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsConnetti, "tsConnetti")
        Me.MyImageList1.SetImageKeyTSI(Me.tsConnetti, resources.GetString("tsConnetti.ImageKeyTSI"))
        Me.tsConnetti.Name = "tsConnetti"
        '
        'tsConnetti2
        '
        Me.tsConnetti2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsConnetti2, "tsConnetti2")
        Me.MyImageList1.SetImageKeyTSI(Me.tsConnetti2, resources.GetString("tsConnetti2.ImageKeyTSI"))
        Me.tsConnetti2.Name = "tsConnetti2"
        '
        'tsFerma
        '
        Me.tsFerma.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsFerma, "tsFerma")
        Me.MyImageList1.SetImageKeyTSI(Me.tsFerma, resources.GetString("tsFerma.ImageKeyTSI"))
        Me.tsFerma.Name = "tsFerma"
        '
        'tsSep3
        '
        Me.tsSep3.Name = "tsSep3"
        resources.ApplyResources(Me.tsSep3, "tsSep3")
        '
        'tsEsci
        '
        Me.tsEsci.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsEsci, "tsEsci")
        Me.MyImageList1.SetImageKeyTSI(Me.tsEsci, resources.GetString("tsEsci.ImageKeyTSI"))
        Me.tsEsci.Name = "tsEsci"
        '
        'frmClientOPC
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnlDX)
        Me.Controls.Add(Me.Splitter)
        Me.Controls.Add(Me.pnlSX)
        Me.Controls.Add(Me.ts)
        Me.Controls.Add(Me.mnuStrip)
        Me.Controls.Add(Me.ss)
        Me.Name = "frmClientOPC"
        Me.pnlSX.ResumeLayout(False)
        Me.pnlSX2.ResumeLayout(False)
        Me.cmsTV.ResumeLayout(False)
        Me.pnlDX.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.tpOPCServer.ResumeLayout(False)
        Me.cmsNetBrowse.ResumeLayout(False)
        Me.tpBrowsing.ResumeLayout(False)
        Me.cmsOPCBrowse.ResumeLayout(False)
        Me.tpItemDA.ResumeLayout(False)
        CType(Me.gridItemDA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsListGridItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpEventi.ResumeLayout(False)
        CType(Me.grdEventi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsEventiAE.ResumeLayout(False)
        CType(Me.bsEventNotification, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConditions.ResumeLayout(False)
        CType(Me.grdConditions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCondAE.ResumeLayout(False)
        CType(Me.bsCondition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpErrori.ResumeLayout(False)
        Me.ss.ResumeLayout(False)
        Me.ss.PerformLayout()
        Me.mnuStrip.ResumeLayout(False)
        Me.mnuStrip.PerformLayout()
        Me.ts.ResumeLayout(False)
        Me.ts.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
