' Partial form code for the OPC client window. It saves and restores the window layout, manages
' the recent-projects menu, and starts, opens and closes projects. It switches behaviour on
' mOPCClientGUI.IsLib: hosted as a library it hides file commands and detaches servers on close,
' while standalone it prompts to save changes. Load applies stored settings and the language.
' ApriProgetto checks for unsaved changes, closes the current project and reads the new file.
' After a standard file is read, its connection states are rebuilt onto the tree nodes and the
' grid is refreshed once.
Imports System.ComponentModel
Imports Landador.OPC
Imports Landador.Controlli
Imports Landador.Utilita
Imports Landador.Controlli.Renderer
Imports Landador.Configurazione
Imports Landador.OPC.AE
Imports Landador.OPC.DA
Imports Landador.Risorse
Imports Landador.Extensions
Imports System.Reflection
Imports System.Collections.Generic
Imports System.IO


Partial Class frmClientOPC

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releases the designer components container only on an explicit dispose, not from the
    ''' finalizer path, then lets the base form release its own resources.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Window layout snapshot used by both the global settings and each project file; the getter
    ''' builds a fresh object on every read, so changes to the returned object do not affect the
    ''' form.
    ''' </summary>
    Public Property Impostazioni() As ImpostazioniFinestra
        Get
            Dim setting As New ImpostazioniFinestra
            With setting
                .WindowState = Me.WindowState
                ' Bounds come from the mLeft2/mTop2/mWidth2/mHeight2 fields, which only track the
                ' Normal state, so a maximized window still saves its restored size.
                .Left = mLeft2
                .Top = mTop2
                .Width = mWidth2
                .Height = mHeight2
                .PosSplitter = Me.Splitter.SplitPosition
                .ErrorsColumnsWidths.Clear()
                .ErrorsColumnsWidths.AddRange(Me.mOPCClientGUI.Logger.LogControl.ColumnsWidth)
                .ItemColumnsWidths.Clear()
                ' Every item grid column is saved, including column 0, so the saved count matches
                ' Cols.Count when the same grid layout is restored.
                For i As Integer = 0 To Me.gridItemDA.Cols.Count - 1
                    .ItemColumnsWidths.Add(Me.gridItemDA.Cols(i).Width)
                Next
            End With
            Return setting
        End Get
        Set(ByVal value As ImpostazioniFinestra)
            With value
                ' Bounds are applied before WindowState, so a window saved as maximized still
                ' returns to the saved normal size when restored.
                Me.SetBounds(.Left, .Top, .Width, .Height)
                Me.WindowState = .WindowState
                Me.Splitter.SplitPosition = .PosSplitter
                Me.mOPCClientGUI.Logger.LogControl.ColumnsWidth = .ErrorsColumnsWidths
                ' Widths are applied only when the saved count equals the current column count, so
                ' a layout from a grid with different columns is ignored instead of misaligned.
                ' Column 0, the status image column, keeps its own width.
                If Me.gridItemDA.Cols.Count = .ItemColumnsWidths.Count Then
                    For i As Integer = 1 To Me.gridItemDA.Cols.Count - 1
                        Me.gridItemDA.Cols(i).Width = .ItemColumnsWidths(i)
                    Next
                End If
            End With
        End Set
    End Property


    ''' <summary>
    ''' Records position and size on every move or resize, but only in the Normal state, so
    ''' minimizing or maximizing never overwrites the bounds that Impostazioni saves.
    ''' </summary>
    Private Sub Dimensioni_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move
        If Me.WindowState = FormWindowState.Normal Then
            mLeft2 = Me.Left
            mTop2 = Me.Top
            mWidth2 = Me.Width
            mHeight2 = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Builds the recent-file menu caption with a two-digit number, for example 3 and "C:\p.mocnet"
    ''' give "03 - C:\p.mocnet". The prefix is five characters for numbers 1 to 99, which the
    ''' Substring(5) calls rely on to get the path back.
    ''' </summary>
    Private Function getFileRecenteText(ByVal i As Int32, ByVal nomefile As String) As String
        Return i.ToString("00") + " - " + nomefile
    End Function

    ''' <summary>
    ''' The getter strips the five-character number prefix from each menu caption and returns plain
    ''' paths in menu order. The setter inserts entries at the top of the menu in list order.
    ''' </summary>
    Public Property FileRecenti() As List(Of String)
        Get
            Dim files As New List(Of String)
            With Me.msFileProgettiRecenti.DropDownItems
                For i As Int32 = 0 To .Count - 1
                    files.Add(.Item(i).Text.Substring(5))
                Next
            End With
            Return files
        End Get
        Set(ByVal value As List(Of String))
            ' pos counts only accepted entries, so the numbering stays consecutive when files that
            ' no longer exist or empty strings are skipped; for example, inputs A, missing, B
            ' become "01 - A" and "02 - B".
            Dim pos As Int32 = 0
            With Me.msFileProgettiRecenti.DropDownItems
                For i As Int32 = 0 To value.Count - 1
                    Dim fileRecente As String = value.Item(i).ToString

                    'controlla che questo file esista
                    If fileRecente.Length > 0 AndAlso System.IO.File.Exists(fileRecente) Then
                        Dim mi As New ToolStripMenuItem With {.Text = Me.getFileRecenteText(pos + 1, fileRecente)}
                        AddHandler mi.Click, Me.mEventHandlerFileRecenti
                        .Insert(pos, mi)
                        pos += 1
                    End If
                Next
            End With
        End Set
    End Property

    ''' <summary>
    ''' Moves the file just opened to the top of the recent list: insert as 01, drop any older copy,
    ''' renumber, and trim the list.
    ''' </summary>
    Private Sub aggiornaFileRecenti(ByVal nomeFile As String)

        With Me.msFileProgettiRecenti.DropDownItems
            'inserisce all'inizio la voce che sto aprendo
            Dim mi As New ToolStripMenuItem With {.Text = Me.getFileRecenteText(1, nomeFile)}
            AddHandler mi.Click, Me.mEventHandlerFileRecenti
            .Insert(0, mi)
            'cerca nel menu voci precedentemente aperte
            For i As Int32 = 1 To .Count - 1
                If .Item(i).Text = Me.getFileRecenteText(i, nomeFile) Then
                    'trovata un'occorrenza devo toglierla dalle voci di menu
                    RemoveHandler .Item(i).Click, Me.mEventHandlerFileRecenti
                    .RemoveAt(i)
                    Exit For
                End If
            Next
            'effettua la scalatura
            For i As Int32 = 1 To .Count - 1
                ' Renumbers every entry below the new top item to its position plus one, so after
                ' a removal or insert the captions read 01, 02, 03 without gaps.
                .Item(i).Text = Me.getFileRecenteText(i + 1, .Item(i).Text.Substring(5))
            Next
            'se ci sono troppe voci aggiuntesi an tronca
            If .Count = 21 Then
                RemoveHandler .Item(MAX_FILE_RECENTI).Click, Me.mEventHandlerFileRecenti
                .RemoveAt(MAX_FILE_RECENTI)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Recovers the path by removing the "NN - " prefix from the clicked caption. ApriProgetto then
    ''' moves the entry back to the top of the list when the load succeeds.
    ''' </summary>
    Private Sub msFileRecentiClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim nomeFile As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Text.Substring(5)

        ApriProgetto(nomeFile)
    End Sub
    ''' <summary>
    ''' Returns True when the caller may discard the current project. That happens when nothing
    ''' changed, when the user answers No, or when the user answers Yes and the save succeeds.
    ''' Cancel or a failed save returns False.
    ''' </summary>
    Private Function checkModificato() As Boolean

        If Me.mOPCClientGUI.Modificato Then
            Select Case MsgBox(TestiComuni.ProgettoModificato, MsgBoxStyle.Information Or MsgBoxStyle.YesNoCancel, Configurazione.App.Descrizione)
                Case MsgBoxResult.No

                Case MsgBoxResult.Yes
                    Return salvaProgetto()

                Case MsgBoxResult.Cancel
                    Return False

            End Select
        End If
        Return True
    End Function

#Region " Form "

    ''' <summary>
    ''' Both constructors create the same grid list, file dialog filter, image map and shared
    ''' recent-file handler before InitializeComponent. Load, Init and Closing all read
    ''' mOPCClientGUI, which only the overload below assigns.
    ''' </summary>
    Public Sub New()
        mGlobalGridItems = New ListGridItem()
        mSelectedNode = Nothing
        mRefreshGridEnabled = True
        mNomeFile = NO_NAME
        mAttibutiAssembly = New Configurazione.AssemblyAttributes(Assembly.GetExecutingAssembly())
        mFilter = "File " + mAttibutiAssembly.Title + " (*.mocnet)|*.mocnet|File XML (*.xml)|*.xml"
        mImgItemMap = New Hashtable()
        ' A single delegate instance is kept so that RemoveHandler in aggiornaFileRecenti can
        ' detach exactly the handler that was added.
        mEventHandlerFileRecenti = New EventHandler(AddressOf msFileRecentiClick)
        InitializeComponent()

    End Sub

    Public Sub New(ByVal opcClient As Landador.OPC.OPCClientGUI)
        mGlobalGridItems = New ListGridItem()
        mSelectedNode = Nothing
        mRefreshGridEnabled = True
        mNomeFile = NO_NAME
        mAttibutiAssembly = New Configurazione.AssemblyAttributes(Assembly.GetExecutingAssembly())
        mFilter = "File " + mAttibutiAssembly.Title + " (*.mocnet)|*.mocnet|File XML (*.xml)|*.xml"
        mImgItemMap = New Hashtable()
        mEventHandlerFileRecenti = New EventHandler(AddressOf msFileRecentiClick)
        InitializeComponent()
        Me.mOPCClientGUI = opcClient
    End Sub

    ''' <summary>
    ''' In library mode the servers already exist in mOPCClientGUI, so only the GUI is rebuilt.
    ''' Standalone, the form starts from an empty project.
    ''' </summary>
    Public Sub Init()

        If Me.mOPCClientGUI.IsLib Then
            'caso libreria
            Me.UpdateGUI()
        Else
            Me.nuovoProgetto()
        End If

    End Sub

    ''' <summary>
    ''' The caption shows the localized untitled text while mNomeFile still holds the NO_NAME
    ''' marker. In library mode the file name is never shown.
    ''' </summary>
    Public Sub SetText()
        If Me.mOPCClientGUI.IsLib Then
            Me.Text = " " + mAttibutiAssembly.Description
        Else
            Dim nomefile As String
            If Me.mNomeFile = NO_NAME Then
                nomefile = TestiComuni.SenzaNome
            Else
                nomefile = Me.mNomeFile
            End If
            Me.Text = " " + mAttibutiAssembly.Description + " - " + nomefile
        End If
    End Sub

    ''' <summary>
    ''' The Office 2007 renderer must be installed first, because the next line casts
    ''' ToolStripManager.Renderer to Office2007Renderer. The splitter uses the toolbar colour
    ''' darkened by 30.
    ''' </summary>
    Private Sub rendering()

        Utils.SetManagerRenderer(Utils.RendererType.Office_2007)

        Dim bcolor As Color = CType(ToolStripManager.Renderer, Office2007Renderer).Toolstrip.BackgroundTop
        Dim backgroundSel As Color = Controlli.Drawing.Colors.DarkColor(bcolor, 15)
        Dim brushBorder2 As Color = Controlli.Drawing.Colors.DarkColor(bcolor, 30)

        Me.grdConditions.Styles.EmptyArea.BackColor = SystemColors.Window
        Me.grdEventi.Styles.EmptyArea.BackColor = SystemColors.Window
        Me.gridItemDA.Styles.EmptyArea.BackColor = SystemColors.Window

        Me.Splitter.BackColor = brushBorder2
        Me.BackColor = bcolor
        Me.mnuStrip.BackColor = bcolor
        Me.ss.BackColor = bcolor

        Me.ctlLogger.HeaderBackColor = TabControl.SelectedTabColor

    End Sub

    ''' <summary>
    ''' Pushes the project's date-time format to the logger, the settings and the static UtilityOPC
    ''' formatter, so timestamps everywhere follow the loaded project.
    ''' </summary>
    Private Sub updateDateTimeFormat()
        With Me.mOPCClientGUI
            .Logger.DateTimeFormat = .Project.DateTimeFormat.DateTimeMs
            .Setting.DateTimeFormat = .Project.DateTimeFormat
            UtilityOPC.DateTimeFormat = .Project.DateTimeFormat.DateTimeMs
        End With
    End Sub

    ''' <summary>
    ''' Load order matters: menu icons are copied before the language is set, and the item grid's
    ''' image map is attached before the data source is bound.
    ''' </summary>
    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '' aggiorna icona app
        Me.Icon = AssemblyVersion.Icon
        Me.MyImageList1.ImageList.Images.Add("AppIcon", Me.Icon)
        Me.msAiutoAbout.Image = Icon.ToBitmap

        Me.slVer.Text = mAttibutiAssembly.VersionFormatted

        '' treeview
        tvConnessioni.ImageList = ilImmagini

        Me.loadMenuIcons()

        '' parte grafica carina:
        rendering()

        '' adatta l'altezza della captionrow
        Dim altezza As Int32 = CInt(Me.grdConditions.Rows(0).HeightDisplay * 1.2)
        Me.grdConditions.Rows(0).HeightDisplay = altezza
        Me.grdEventi.Rows(0).HeightDisplay = altezza
        Me.gridItemDA.Rows(0).HeightDisplay = altezza

        Me.ctlBrowseDA.Visible = True
        Me.ctlBrowseAE.Visible = False
        Me.ctlBrowseDA.Dock = DockStyle.Fill
        Me.ctlBrowseAE.Dock = DockStyle.Fill

        Me.ApplyNoChanges(Me.mOPCClientGUI.NoChanges)


        Me.SetText()
        Me.msAiutoAbout.Text = TestiComuni.FormAbout.FormatWith(Me.mAttibutiAssembly.Description)

        ' A stored layout that cannot be applied is ignored, and the form keeps its designer
        ' layout.
        Try
            If Not Me.mOPCClientGUI.Setting.SettingsFinestra Is Nothing Then
                Me.Impostazioni = Me.mOPCClientGUI.Setting.SettingsFinestra
            End If
        Catch ex As Exception

        End Try

        Me.msStrumentiTopMost.Checked = Me.mOPCClientGUI.Setting.TopMost
        Me.TopMost = Me.mOPCClientGUI.Setting.TopMost

        ' Standalone mode restores the recent files, with load errors swallowed. Library mode
        ' hides the new, open, save-as, recent, update and language commands.
        If Not Me.mOPCClientGUI.IsLib Then
            'sezione non accessibile dall'esterno
            Try
                Me.FileRecenti = Me.mOPCClientGUI.Setting.FileRecenti
            Catch ex As Exception
            End Try
        Else

            Me.msAiutoUpdate.Visible = False
            Me.msFileNuovo.Visible = False
            Me.tsNuovo.Visible = False
            Me.tsSalva.Visible = False
            Me.tsApri.Visible = False
            Me.tsSep1.Visible = False
            Me.msFileSalvaConNome.Visible = False
            Me.msFileProgettiRecenti.Visible = False
            Me.msFileSep2.Visible = False
            Me.msStrumentiInglese.Visible = False
            Me.msStrumentiItaliano.Visible = False
            Me.msStrumentiSep1.Visible = False


            Me.msStrumentiSep2.Visible = False

        End If


        ' Maps each connection state to an image, so column 0 of the item grid shows only a status
        ' icon for each item's state.
        Dim imgItemMap As Hashtable = Me.mImgItemMap
        imgItemMap.Add(OPC.Common.ConnectionState.NotConnected, Me.ilImmagini.Images(2)) 'NotConnected
        imgItemMap.Add(OPC.Common.ConnectionState.ConnectException, Me.ilImmagini.Images(1)) 'ConnectException
        imgItemMap.Add(OPC.Common.ConnectionState.Connected, Me.ilImmagini.Images(3)) 'Connected
        imgItemMap.Add(OPC.Common.ConnectionState.Subscribed, Me.ilImmagini.Images(0)) 'Subscribed

        With Me.gridItemDA.Cols(0)
            .ImageMap = imgItemMap
            .ImageAndText = False
            .ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

        End With

        Me.setLanguage(Me.mOPCClientGUI.Setting.Language)

        Me.bsListGridItem.DataSource = Me.mGlobalGridItems


    End Sub
    ''' <summary>
    ''' In library mode the window closes without prompting. Servers stop syncing their events
    ''' through this form, and every list, tree and grid is emptied while grid refresh is off.
    ''' Standalone mode may cancel the close.
    ''' </summary>
    Private Sub frm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        If mOPCClientGUI.IsLib Then

            With Me.mOPCClientGUI
                'caso libreria
                Me.mRefreshGridEnabled = False
                Me.Cursor = Cursors.WaitCursor

                ' Clearing SynchronizingObject keeps server events from being marshalled to a form
                ' that is closing, while the servers stay owned by mOPCClientGUI.
                For Each server As DA.OPCServerDA In .ServersDA
                    server.SynchronizingObject = Nothing
                Next
                For Each server As AE.OPCServerAE In .ServersAE
                    server.SynchronizingObject = Nothing
                Next

                Me.mGlobalGridItems.Clear()

                Me.ctlBrowseDA.Clear()
                Me.ctlBrowseAE.Clear()
                Me.tvConnessioni.Nodes.Clear()
                Me.updateGlobalList(Nothing, True)
                Me.updateGrid(True)
                Me.Cursor = Cursors.Default

            End With
        Else

            If Me.mOPCClientGUI.Modificato Then

                ' Activates the window so that the unsaved-changes prompt appears over it.
                Me.Activate()
                Select Case MsgBox(TestiComuni.ProgettoModificato, MsgBoxStyle.Information Or MsgBoxStyle.YesNoCancel, Me.mAttibutiAssembly.Description)
                    Case MsgBoxResult.No

                        'all'uscita non salva quindi esce così con la modifica
                    Case MsgBoxResult.Cancel

                        'non salva ma lo riporta indietro
                        e.Cancel = True
                        Exit Sub
                    Case MsgBoxResult.Yes
                        ' A cancelled or failed save keeps the window open.
                        If Not Me.salvaProgetto() Then e.Cancel = True : Exit Sub
                End Select

            End If

            ' Reached only when there were no changes, or the user chose No, or the save
            ' succeeded.
            Me.chiudiProgetto()
        End If

    End Sub

    ''' <summary>
    ''' Copies the caption and image of each main-menu command to the matching tree context-menu
    ''' item. With update True it refreshes only text and images, for example after a language
    ''' change, and does not add the click handlers a second time.
    ''' </summary>
    Private Sub loadMenuIcons(Optional ByVal update As Boolean = False)

        With cmsTVAvvia
            .Text = Me.msSessioneAvvia.Text
            .Image = Me.msSessioneAvvia.Image
        End With
        With cmsTVAvvia2
            .Text = Me.msSessioneAvvia2.Text
            .Image = Me.msSessioneAvvia2.Image
        End With
        With cmsTVConnetti
            .Text = Me.msSessioneConnetti.Text
            .Image = Me.msSessioneConnetti.Image
        End With
        With cmsTVConnetti2
            .Text = Me.msSessioneConnetti2.Text
            .Image = Me.msSessioneConnetti2.Image
        End With
        With cmsTVFerma
            .Text = Me.msSessioneFerma.Text
            .Image = Me.msSessioneFerma.Image
        End With
        With cmsTVElimina
            .Text = Me.msModificaElimina.Text
            .Image = Me.msModificaElimina.Image
        End With
        With cmsTVProperty
            .Text = Me.msModificaProprietà.Text
            .Image = Me.msModificaProprietà.Image
        End With


        If Not update Then
            AddHandler cmsTVAvvia.Click, AddressOf mnuSessioneAvvia_Click
            AddHandler cmsTVAvvia2.Click, AddressOf mnuSessioneAvvia2_Click
            AddHandler cmsTVConnetti.Click, AddressOf Me.mnuSessioneConnetti_Click
            AddHandler cmsTVConnetti2.Click, AddressOf Me.mnuSessioneConnetti2_Click

            AddHandler cmsTVFerma.Click, AddressOf mnuSessioneFerma_Click
            AddHandler cmsTVElimina.Click, AddressOf mnuModificaElimina_Click
            AddHandler cmsTVProperty.Click, AddressOf mnuModificaProprietà_Click
        End If

    End Sub

    ''' <summary>
    ''' True puts the form in read-only mode: file and delete commands, browsing controls and
    ''' network browse are disabled, and the server and browsing tabs are hidden.
    ''' </summary>
    Public Sub ApplyNoChanges(ByVal value As Boolean)
        '' lavoro sui menu ed i bottoni
        Me.msFileNuovo.Enabled = Not value
        Me.msFileApri.Enabled = Not value
        Me.msFileSalva.Enabled = Not value
        Me.msFileSalvaConNome.Enabled = Not value

        Me.msModificaElimina.Enabled = Not value
        Me.tsElimina.Enabled = Not value

        ''quelli disabilitati vanno anche pelati
        Me.ctlBrowseDA.Enabled = Not value
        Me.ctlBrowseAE.Enabled = Not value

        Me.NetBrowse.Enabled = Not value


        If value Then
            Me.TabControl.HideTabPage(tpOPCServer)
            Me.TabControl.HideTabPage(tpBrowsing)

        Else
            ' Both pages are shown at index 0, so the order of these two calls decides which page
            ' ends up first.
            Me.TabControl.ShowTabPage(tpBrowsing, 0)
            Me.TabControl.ShowTabPage(tpOPCServer, 0)

        End If
    End Sub


#End Region

#Region " Progetto "

    ''' <summary>
    ''' Replaces the project with an empty one that takes its date-time format from the global
    ''' settings. AcceptChanges after Clear leaves the emptied data set with no pending changes.
    ''' </summary>
    Private Sub nuovoProgetto()
        Me.Cursor = Cursors.WaitCursor
        Me.mNomeFile = NO_NAME
        With Me.mOPCClientGUI
            .Project = New Project
            .Project.DateTimeFormat.Index = .Setting.DateTimeFormat.Index
            .ProgettoDS.Clear()
            .ProgettoDS.AcceptChanges()
        End With
        Me.SetText()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The file is opened only if checkModificato allows the current project to be discarded.
    ''' updateDateTimeFormat runs either way, so after a cancel it reapplies the current project's
    ''' format.
    ''' </summary>
    Friend Sub ApriProgetto(ByVal nomeFile As String)
        Me.Cursor = Cursors.WaitCursor

        If Me.checkModificato() Then
            Me.mOPCClientGUI.Modificato = False
            chiudiProgetto()

            ' The extension is lower-cased, so ".XML" also uses the XML reader. Every other
            ' extension, including .mocnet, goes to the standard reader.
            Dim ext As String = System.IO.Path.GetExtension(nomeFile).ToLower()

            Select Case ext

                Case ".xml"
                    Me.apriProgettoXML(nomeFile)
                Case Else
                    Me.apriProgettoStandard(nomeFile)

            End Select

        End If

        Me.updateDateTimeFormat()

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads the project, applies its log and window settings, creates its servers, rebuilds the
    ''' tree, then restores each node's saved connection state. On any exception it logs the error
    ''' and falls back to a new empty project.
    ''' </summary>
    Private Sub apriProgettoStandard(ByVal nomeFile As String)
        With Me.mOPCClientGUI
            Try


                .Project = Project.ReadFromFile(nomeFile)
                Me.mNomeFile = nomeFile
                .Modificato = False
                Me.SetText()

                If Not .Project.SettingsLog Is Nothing Then
                    .Logger.Impostazioni = .Project.SettingsLog
                End If
                If Not .Project.SettingsFinestra Is Nothing Then
                    Me.Impostazioni = .Project.SettingsFinestra
                End If


                ' UpdateGUI must run after the servers are added, because the loops below find
                ' tree nodes by server ID and client-handle keys.
                .ServersDA.AddRange(OPCClientGUI.LoadServersDA(.Project.SettingsServersDA))
                .ServersAE.AddRange(OPCClientGUI.LoadServersAE(.Project.SettingsServersAE))

                Me.UpdateGUI()

                ' Grid refresh stays off while node states are set one by one, and
                ' updateGrid(True) then rebuilds the grid once at the end.
                Me.mRefreshGridEnabled = False

                Dim serverImp As ImpostazioniServerDA
                Dim serverAEImp As ImpostazioniServerAE
                Dim serverDA As DA.OPCServerDA
                Dim serverAE As AE.OPCServerAE

                Dim groupImp As ImpostazioniGruppo
                Dim group As DA.OPCGroup

                Dim itemImp As ImpostazioniItem
                Dim subscrImp As ImpostazioniSottoscrizione

                Dim statoUniforme As Boolean
                Dim stato As OPC.Common.ConnectionState

                For Each serverImp In .Project.SettingsServersDA
                    'vediamo tutti i server DA
                    serverDA = .ServersDA(serverImp.ID.ToString)
                    Dim nodoServerDA As NodoServerDA = CType(Me.tvConnessioni.Nodes(serverImp.ID.ToString), NodoServerDA)

                    If serverImp.Connected Then
                        Me.setStato(nodoServerDA, OPC.Common.ConnectionState.Connected, False)
                    End If

                    For Each groupImp In serverImp.Gruppi
                        ' A group is uniform when all its items share the first item's status.
                        ' Items Connected, Connected give a state set once on the group node and
                        ' passed down. Items Connected, Subscribed set the group without
                        ' propagation and then each item separately. An empty group counts as not
                        ' uniform and has no items to set.
                        statoUniforme = True
                        If groupImp.Items.Count = 0 Then
                            statoUniforme = False
                        Else
                            stato = groupImp.Items(0).Status
                            For i As Int32 = 1 To groupImp.Items.Count - 1
                                If Not groupImp.Items(i).Status = stato Then
                                    statoUniforme = False
                                    Exit For
                                End If
                            Next
                        End If

                        group = serverDA.Groups(groupImp.ClientHandle.ToString)
                        Dim nodoGroup As NodoGruppo = CType(nodoServerDA.Nodes(groupImp.ClientHandle.ToString), NodoGruppo)
                        If statoUniforme Then
                            'imposta la cosa a connesso
                            Me.setStato(nodoGroup, groupImp.Status, True)
                        Else
                            Me.setStato(nodoGroup, groupImp.Status, False)

                            For Each itemImp In groupImp.Items
                                Dim item As DA.OPCItem = group.Items(itemImp.ClientHandle.ToString)

                                Dim nodoItem As NodoItem = CType(nodoGroup.Nodes(itemImp.ClientHandle.ToString), NodoItem)
                                Me.setStato(nodoItem, itemImp.Status, False)
                            Next

                        End If
                    Next
                Next

                For Each serverAEImp In .Project.SettingsServersAE
                    'vediamo tutti i server AE
                    serverAE = .ServersAE(serverAEImp.ID.ToString)
                    Dim nodoServerAE As NodoServerAE = CType(Me.tvConnessioni.Nodes(serverAEImp.ID.ToString), NodoServerAE)

                    If serverAEImp.Connected Then
                        Me.setStato(nodoServerAE, OPC.Common.ConnectionState.Connected, False)
                    End If

                    ' Subscriptions are always set one at a time, without propagation.
                    For Each subscrImp In serverAEImp.Sottoscrizioni
                        Dim sub1 As AE.Subscription = serverAE.Subscriptions(subscrImp.ClientHandle.ToString)
                        Dim nodoSubscr As NodoSottoscrizione = CType(nodoServerAE.Nodes(subscrImp.ClientHandle.ToString), NodoSottoscrizione)
                        Me.setStato(nodoSubscr, subscrImp.Status, False)
                    Next

                Next

                Me.updateGrid(True)


                ' In library mode a loaded project is left marked as modified, while standalone it
                ' counts as unchanged.
                If .IsLib Then
                    .Modificato = True
                Else
                    .Modificato = False
                End If
                .Logger.WriteInfo(TestiCommon.ProjectLoad.FormatWith(nomeFile), True)
                ' The recent list is updated only after a successful load, because an exception
                ' skips this line.
                Me.aggiornaFileRecenti(nomeFile)

            Catch ex As Exception
                .Logger.WriteError(ex.Message, True)
                ' Switches to tab index 5, then closes the partly loaded project and starts an
                ' empty one so the form is not left half built.
                Me.TabControl.SelectedIndex = 5
                Me.chiudiProgetto()
                Me.nuovoProgetto()
            End Try
        End With
    End Sub

#End Region


End Class
