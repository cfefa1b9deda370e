Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmClientOPC
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form "
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Timer1Secondo As System.Windows.Forms.Timer
    Friend WithEvents pnlSX As System.Windows.Forms.Panel
    Friend WithEvents Splitter As System.Windows.Forms.Splitter
    Friend WithEvents pnlDX As System.Windows.Forms.Panel
    Friend WithEvents tv As Landador.Controlli.TreeViewEx
    Private WithEvents TabControl As Landador.Controlli.TabControlEx
    Private WithEvents tpOPCServer As System.Windows.Forms.TabPage
    Private WithEvents tpBrowsing As System.Windows.Forms.TabPage
    Private WithEvents tpItems As System.Windows.Forms.TabPage
    Private WithEvents tpErrori As System.Windows.Forms.TabPage
    Friend WithEvents ilImmagini As System.Windows.Forms.ImageList
    Friend WithEvents grdItems As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents CultureManager1 As Landador.Utils.CultureManager
    Friend WithEvents ss As System.Windows.Forms.StatusStrip
    Friend WithEvents slSimulation As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents slData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents slOra As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents msFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileNuovo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileApri As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSalva As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSalvaConNome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msFileProgettiRecenti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msFileEsci As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msModifica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msModificaAddServer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msModificaAddSubscription As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msModificaAddItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msModificaElimina As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEditSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msModificaProprietà As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msSessione As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msSessioneAvvia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msSessioneAvvia2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumenti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiOpzioniLogger As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msStrumentiItaliano As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiInglese As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiuto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiutoGuida As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiutoSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msAiutoAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msSessioneFerma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTV As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsTVSyncRead As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTVAsyncRead As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTVRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsOPCBrowse As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsOPCBrowseTutte As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsOPCBrowseTuttoIlRamo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsOPCBrowseRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsBrowseNet As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsNetBrowseRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsEventiAE As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsEventiAECancella As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsCondAE As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsCondAERefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsOPCBrowseSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsEventiAECancellaTutti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsCondAEAck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts As System.Windows.Forms.ToolStrip
    Friend WithEvents tsNuovo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsApri As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSalva As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsAvvia As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsAvvia2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsElimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsProperty As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsFerma As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsEsci As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmsTVSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsTVAvvia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTVAvvia2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTVFerma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTVSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsTVElimina As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsTVProperty As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctlBrowseUA As Landador.OPCUA.Controls.BrowseUA
    Friend WithEvents ctlBrowseNet As Landador.OPCUA.Controls.BrowseNet
    Friend WithEvents MyImageList1 As Landador.ImageList.MyIconImageList
    Friend WithEvents msStrumentiClientConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctlLogger As Landador.McLog.LoggerControl
    Friend WithEvents bsGridItem As System.Windows.Forms.BindingSource
    Friend WithEvents msStrumentiTopMost As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiutoUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents slVer As System.Windows.Forms.ToolStripStatusLabel

    'Note: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClientOPC))
        Dim ImpostazioniBrowseUA1 As Landador.OPCUA.ImpostazioniBrowseUA = New Landador.OPCUA.ImpostazioniBrowseUA()
        Me.Timer1Secondo = New System.Windows.Forms.Timer(Me.components)
        Me.pnlSX = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tv = New Landador.Controlli.TreeViewEx()
        Me.cmsTV = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsTVSyncRead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVAsyncRead = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsTVAvvia = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVAvvia2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVFerma = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsTVElimina = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTVProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilImmagini = New System.Windows.Forms.ImageList(Me.components)
        Me.Splitter = New System.Windows.Forms.Splitter()
        Me.pnlDX = New System.Windows.Forms.Panel()
        Me.TabControl = New Landador.Controlli.TabControlEx()
        Me.tpOPCServer = New System.Windows.Forms.TabPage()
        Me.ctlBrowseNet = New Landador.OPCUA.Controls.BrowseNet()
        Me.cmsBrowseNet = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsNetBrowseRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.tpBrowsing = New System.Windows.Forms.TabPage()
        Me.ctlBrowseUA = New Landador.OPCUA.Controls.BrowseUA()
        Me.tpItems = New System.Windows.Forms.TabPage()
        Me.grdItems = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsGridItem = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpErrori = New System.Windows.Forms.TabPage()
        Me.ctlLogger = New Landador.McLog.LoggerControl()
        Me.cmsEventiAE = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsEventiAECancella = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsEventiAECancellaTutti = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCondAE = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsCondAERefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCondAEAck = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOPCBrowse = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsOPCBrowseTutte = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOPCBrowseTuttoIlRamo = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsOPCBrowseSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsOPCBrowseRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.CultureManager1 = New Landador.Utils.CultureManager(Me.components)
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
        Me.msModificaAddSubscription = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaAddItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.msEditSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msModificaElimina = New System.Windows.Forms.ToolStripMenuItem()
        Me.msModificaProprietà = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessione = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneAvvia = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneAvvia2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.msSessioneFerma = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumenti = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiOpzioniLogger = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiClientConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiTopMost = New System.Windows.Forms.ToolStripMenuItem()
        Me.msStrumentiSep1 = New System.Windows.Forms.ToolStripSeparator()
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
        Me.tsFerma = New System.Windows.Forms.ToolStripButton()
        Me.tsSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsEsci = New System.Windows.Forms.ToolStripButton()
        Me.MyImageList1 = New Landador.ImageList.MyIconImageList()
        Me.pnlSX.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.cmsTV.SuspendLayout()
        Me.pnlDX.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.tpOPCServer.SuspendLayout()
        Me.cmsBrowseNet.SuspendLayout()
        Me.tpBrowsing.SuspendLayout()
        Me.tpItems.SuspendLayout()
        CType(Me.grdItems, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsGridItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpErrori.SuspendLayout()
        Me.cmsEventiAE.SuspendLayout()
        Me.cmsCondAE.SuspendLayout()
        Me.cmsOPCBrowse.SuspendLayout()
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
        Me.pnlSX.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.pnlSX, "pnlSX")
        Me.pnlSX.Name = "pnlSX"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.tv)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'tv
        '
        resources.ApplyResources(Me.tv, "tv")
        Me.tv.ContextMenuStrip = Me.cmsTV
        Me.tv.ItemHeight = 16
        Me.tv.Name = "tv"
        '
        'cmsTV
        '
        Me.MyImageList1.SetImageList(Me.cmsTV, CBool(resources.GetObject("cmsTV.ImageList")))
        Me.cmsTV.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsTVSyncRead, Me.cmsTVAsyncRead, Me.cmsTVRefresh, Me.cmsTVSep1, Me.cmsTVAvvia, Me.cmsTVAvvia2, Me.cmsTVFerma, Me.cmsTVSep2, Me.cmsTVElimina, Me.cmsTVProperty})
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
        Me.cmsTVAvvia.Name = "cmsTVAvvia"
        resources.ApplyResources(Me.cmsTVAvvia, "cmsTVAvvia")
        '
        'cmsTVAvvia2
        '
        Me.cmsTVAvvia2.Name = "cmsTVAvvia2"
        resources.ApplyResources(Me.cmsTVAvvia2, "cmsTVAvvia2")
        '
        'cmsTVFerma
        '
        Me.cmsTVFerma.Name = "cmsTVFerma"
        resources.ApplyResources(Me.cmsTVFerma, "cmsTVFerma")
        '
        'cmsTVSep2
        '
        Me.cmsTVSep2.Name = "cmsTVSep2"
        resources.ApplyResources(Me.cmsTVSep2, "cmsTVSep2")
        '
        'cmsTVElimina
        '
        Me.cmsTVElimina.Name = "cmsTVElimina"
        resources.ApplyResources(Me.cmsTVElimina, "cmsTVElimina")
        '
        'cmsTVProperty
        '
        Me.cmsTVProperty.Name = "cmsTVProperty"
        resources.ApplyResources(Me.cmsTVProperty, "cmsTVProperty")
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
        Me.TabControl.Controls.Add(Me.tpItems)
        Me.TabControl.Controls.Add(Me.tpErrori)
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.MyImageList1.SetImageList(Me.TabControl, CBool(resources.GetObject("TabControl.ImageList")))
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl.TabColorDarker = True
        Me.TabControl.UseBackColorBehindTabs = True
        '
        'tpOPCServer
        '
        Me.tpOPCServer.Controls.Add(Me.ctlBrowseNet)
        resources.ApplyResources(Me.tpOPCServer, "tpOPCServer")
        Me.tpOPCServer.Name = "tpOPCServer"
        '
        'ctlBrowseNet
        '
        Me.ctlBrowseNet.ContextMenuStrip = Me.cmsBrowseNet
        resources.ApplyResources(Me.ctlBrowseNet, "ctlBrowseNet")
        Me.ctlBrowseNet.Name = "ctlBrowseNet"
        '
        'cmsBrowseNet
        '
        Me.MyImageList1.SetImageList(Me.cmsBrowseNet, CBool(resources.GetObject("cmsBrowseNet.ImageList")))
        Me.cmsBrowseNet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsNetBrowseRefresh})
        Me.cmsBrowseNet.Name = "cmsTV"
        resources.ApplyResources(Me.cmsBrowseNet, "cmsBrowseNet")
        '
        'cmsNetBrowseRefresh
        '
        resources.ApplyResources(Me.cmsNetBrowseRefresh, "cmsNetBrowseRefresh")
        Me.MyImageList1.SetImageKeyTSI(Me.cmsNetBrowseRefresh, resources.GetString("cmsNetBrowseRefresh.ImageKeyTSI"))
        Me.cmsNetBrowseRefresh.Name = "cmsNetBrowseRefresh"
        '
        'tpBrowsing
        '
        Me.tpBrowsing.Controls.Add(Me.ctlBrowseUA)
        resources.ApplyResources(Me.tpBrowsing, "tpBrowsing")
        Me.tpBrowsing.Name = "tpBrowsing"
        '
        'ctlBrowseUA
        '
        resources.ApplyResources(Me.ctlBrowseUA, "ctlBrowseUA")
        ImpostazioniBrowseUA1.PosSplitter = 156
        Me.ctlBrowseUA.Impostazioni = ImpostazioniBrowseUA1
        Me.ctlBrowseUA.Name = "ctlBrowseUA"
        Me.ctlBrowseUA.View = Nothing
        '
        'tpItems
        '
        Me.tpItems.Controls.Add(Me.grdItems)
        resources.ApplyResources(Me.tpItems, "tpItems")
        Me.tpItems.Name = "tpItems"
        '
        'grdItems
        '
        Me.grdItems.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdItems.AutoGenerateColumns = False
        Me.grdItems.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        resources.ApplyResources(Me.grdItems, "grdItems")
        Me.grdItems.ContextMenuStrip = Me.cmsTV
        Me.grdItems.DataSource = Me.bsGridItem
        Me.grdItems.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.grdItems.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.grdItems.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdItems.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.grdItems.Name = "grdItems"
        Me.grdItems.Rows.Count = 1
        Me.grdItems.Rows.DefaultSize = 18
        Me.grdItems.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange
        Me.grdItems.ShowCellLabels = True
        Me.grdItems.StyleInfo = resources.GetString("grdItems.StyleInfo")
        Me.grdItems.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'bsGridItem
        '
        Me.bsGridItem.DataSource = GetType(frmClientOPC.GridItem)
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
        'cmsEventiAE
        '
        Me.MyImageList1.SetImageList(Me.cmsEventiAE, CBool(resources.GetObject("cmsEventiAE.ImageList")))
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
        'cmsCondAE
        '
        Me.MyImageList1.SetImageList(Me.cmsCondAE, CBool(resources.GetObject("cmsCondAE.ImageList")))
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
        'cmsOPCBrowse
        '
        Me.MyImageList1.SetImageList(Me.cmsOPCBrowse, CBool(resources.GetObject("cmsOPCBrowse.ImageList")))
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
        'CultureManager1
        '
        Me.CultureManager1.ExcludeProperties.Add("ColumnInfo")
        Me.CultureManager1.ManagedControl = Me
        '
        'ss
        '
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
        Me.slData.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.slData.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.slData.Margin = New System.Windows.Forms.Padding(0, 1, -2, 1)
        Me.slData.Name = "slData"
        '
        'slOra
        '
        resources.ApplyResources(Me.slOra, "slOra")
        Me.slOra.BackColor = System.Drawing.SystemColors.Window
        Me.slOra.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.slOra.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.slOra.Margin = New System.Windows.Forms.Padding(0, 1, 10, 1)
        Me.slOra.Name = "slOra"
        '
        'mnuStrip
        '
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
        Me.msModifica.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msModificaAddServer, Me.msModificaAddSubscription, Me.msModificaAddItem, Me.msEditSep1, Me.msModificaElimina, Me.msModificaProprietà})
        Me.msModifica.Name = "msModifica"
        resources.ApplyResources(Me.msModifica, "msModifica")
        '
        'msModificaAddServer
        '
        resources.ApplyResources(Me.msModificaAddServer, "msModificaAddServer")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddServer, resources.GetString("msModificaAddServer.ImageKeyTSI"))
        Me.msModificaAddServer.Name = "msModificaAddServer"
        '
        'msModificaAddSubscription
        '
        resources.ApplyResources(Me.msModificaAddSubscription, "msModificaAddSubscription")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddSubscription, resources.GetString("msModificaAddSubscription.ImageKeyTSI"))
        Me.msModificaAddSubscription.Name = "msModificaAddSubscription"
        '
        'msModificaAddItem
        '
        resources.ApplyResources(Me.msModificaAddItem, "msModificaAddItem")
        Me.MyImageList1.SetImageKeyTSI(Me.msModificaAddItem, resources.GetString("msModificaAddItem.ImageKeyTSI"))
        Me.msModificaAddItem.Name = "msModificaAddItem"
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
        Me.msSessione.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msSessioneAvvia, Me.msSessioneAvvia2, Me.msSessioneFerma})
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
        'msSessioneFerma
        '
        resources.ApplyResources(Me.msSessioneFerma, "msSessioneFerma")
        Me.MyImageList1.SetImageKeyTSI(Me.msSessioneFerma, resources.GetString("msSessioneFerma.ImageKeyTSI"))
        Me.msSessioneFerma.Name = "msSessioneFerma"
        '
        'msStrumenti
        '
        Me.msStrumenti.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msStrumentiOpzioniLogger, Me.msStrumentiClientConfig, Me.msStrumentiTopMost, Me.msStrumentiSep1, Me.msStrumentiItaliano, Me.msStrumentiInglese})
        Me.msStrumenti.Name = "msStrumenti"
        resources.ApplyResources(Me.msStrumenti, "msStrumenti")
        '
        'msStrumentiOpzioniLogger
        '
        resources.ApplyResources(Me.msStrumentiOpzioniLogger, "msStrumentiOpzioniLogger")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiOpzioniLogger, resources.GetString("msStrumentiOpzioniLogger.ImageKeyTSI"))
        Me.msStrumentiOpzioniLogger.Name = "msStrumentiOpzioniLogger"
        '
        'msStrumentiClientConfig
        '
        resources.ApplyResources(Me.msStrumentiClientConfig, "msStrumentiClientConfig")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiClientConfig, resources.GetString("msStrumentiClientConfig.ImageKeyTSI"))
        Me.msStrumentiClientConfig.Name = "msStrumentiClientConfig"
        '
        'msStrumentiTopMost
        '
        resources.ApplyResources(Me.msStrumentiTopMost, "msStrumentiTopMost")
        Me.MyImageList1.SetImageKeyTSI(Me.msStrumentiTopMost, resources.GetString("msStrumentiTopMost.ImageKeyTSI"))
        Me.msStrumentiTopMost.Name = "msStrumentiTopMost"
        '
        'msStrumentiSep1
        '
        Me.msStrumentiSep1.Name = "msStrumentiSep1"
        resources.ApplyResources(Me.msStrumentiSep1, "msStrumentiSep1")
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
        resources.ApplyResources(Me.msAiutoGuida, "msAiutoGuida")
        Me.MyImageList1.SetImageKeyTSI(Me.msAiutoGuida, resources.GetString("msAiutoGuida.ImageKeyTSI"))
        Me.msAiutoGuida.Name = "msAiutoGuida"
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
        resources.ApplyResources(Me.msAiutoAbout, "msAiutoAbout")
        Me.MyImageList1.SetImageKeyTSI(Me.msAiutoAbout, resources.GetString("msAiutoAbout.ImageKeyTSI"))
        Me.msAiutoAbout.Name = "msAiutoAbout"
        '
        'ts
        '
        Me.ts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MyImageList1.SetImageList(Me.ts, CBool(resources.GetObject("ts.ImageList")))
        Me.ts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsNuovo, Me.tsApri, Me.tsSalva, Me.tsSep1, Me.tsProperty, Me.tsElimina, Me.tsSep2, Me.tsAvvia, Me.tsAvvia2, Me.tsFerma, Me.tsSep3, Me.tsEsci})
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
        Me.Panel1.ResumeLayout(False)
        Me.cmsTV.ResumeLayout(False)
        Me.pnlDX.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.tpOPCServer.ResumeLayout(False)
        Me.cmsBrowseNet.ResumeLayout(False)
        Me.tpBrowsing.ResumeLayout(False)
        Me.tpItems.ResumeLayout(False)
        CType(Me.grdItems, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsGridItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpErrori.ResumeLayout(False)
        Me.tpErrori.PerformLayout()
        Me.cmsEventiAE.ResumeLayout(False)
        Me.cmsCondAE.ResumeLayout(False)
        Me.cmsOPCBrowse.ResumeLayout(False)
        Me.ss.ResumeLayout(False)
        Me.ss.PerformLayout()
        Me.mnuStrip.ResumeLayout(False)
        Me.mnuStrip.PerformLayout()
        Me.ts.ResumeLayout(False)
        Me.ts.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
End Namespace
