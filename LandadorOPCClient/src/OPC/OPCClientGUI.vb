' Hosts an OPC client window together with its log and settings, and holds the DA and AE server
' collections that the window works on. Each constructor gets settings either from a file or from
' its arguments, builds the main form, creates the log bound to the form's logger control, applies
' the log settings, settles the server collections and calls Init on the form last. Closing the
' form copies window and log state back into the settings, writes the settings file only when
' running standalone, and then disposes the instance. Shared helpers convert server collections to
' and from a typed DataSet stored as XML, and to and from lists of settings objects. Project is a
' serializable container for those same settings lists, stamped with configuration info taken from
' the executing assembly.
Imports System.IO
Imports Landador.Configurazione
Imports Landador.Dati
Imports Landador.Extensions
Imports Landador.McLog
Imports Landador.Utility
Imports Landador.OPC
Imports Landador.OPC.Common
Imports Landador.OPC.DA
Imports Landador.OPC.AE
Imports System.ComponentModel

Namespace OPC
  ''' <summary>
  ''' Both standalone use and library use go through this class: the two constructors that take
  ''' server collections switch it into library mode, which changes what is saved when the form
  ''' closes.
  ''' </summary>
  Public Class OPCClientGUI
    Implements IDisposable
#Region "Field"
    ''' <summary>
    ''' Dirty flag behind Modificato, which also shows it in the form title.
    ''' </summary>
    Private mModificato As Boolean
    ''' <summary>
    ''' The field initializers create empty collections, and the library constructors then replace
    ''' them with the collections passed in.
    ''' </summary>
    Private ReadOnly mServersDA As New OPCServerDACollection
    Private ReadOnly mServersAE As New OPCServerAECollection
    ''' <summary>
    ''' Only stored and exposed here; the shared loaders further down take their synchronizing
    ''' object as a parameter instead.
    ''' </summary>
    Private mSynchronizingObject As ISynchronizeInvoke = Nothing
    ''' <summary>
    ''' Declared WithEvents so that FormMain_FormClosing can handle the form's FormClosing event.
    ''' </summary>
    Private WithEvents mFormMain As frmClientOPC
    Private ReadOnly mLogger As Log
    Private ReadOnly mSetting As Settings
    ''' <summary>
    ''' Set to True only by the constructors that receive server collections; while True, closing
    ''' the form neither stores recent files nor saves the settings file.
    ''' </summary>
    Private ReadOnly mIsLib As Boolean = False
    ''' <summary>
    ''' While True, Modificato can never become True.
    ''' </summary>
    Private mNoChanges As Boolean = False
    Private mProject As Project

    ''' <summary>
    ''' Starts from the application path with a .chm extension; only the two-string constructor
    ''' replaces it, through setLanguage.
    ''' </summary>
    Friend HTMLHelp As New HTMLHelp(Path.ChangeExtension(Configurazione.App.Path, ".chm"))

    Friend ProgettoDS As New OPCClientSettings
#End Region

#Region "Proprietà"
    Public Property Project As Project
      Get
        Return mProject
      End Get
      Set(ByVal value As Project)
        mProject = value
      End Set
    End Property


    Friend ReadOnly Property FormMain As frmClientOPC
      Get
        Return mFormMain
      End Get
    End Property

    Friend ReadOnly Property Logger As Log
      Get
        Return mLogger
      End Get
    End Property

    Public ReadOnly Property Setting As Settings
      Get
        Return mSetting
      End Get
    End Property

    Friend ReadOnly Property IsLib As Boolean
      Get
        Return mIsLib
      End Get
    End Property

    Public Property NoChanges As Boolean
      Get
        Return mNoChanges
      End Get
      Set(ByVal value As Boolean)
        mNoChanges = value
        ' mFormMain must already exist, which holds once any constructor has run.
        mFormMain.ApplyNoChanges(value)
      End Set
    End Property
#End Region

#Region "Eventi"
    Public Event Disposed As EventHandler

#End Region

#Region "Collection"
    Public ReadOnly Property ServersDA As OPCServerDACollection
      Get
        Return mServersDA
      End Get
    End Property

    Public ReadOnly Property ServersAE As OPCServerAECollection
      Get
        Return mServersAE
      End Get
    End Property
#End Region

#Region "Proprietà"
    ''' <summary>
    ''' Gets or sets the object used to marshal calls to the component's event handlers.
    ''' </summary>
    ''' <value>The object to marshal the calls to the component’s event handlers.</value>
    ''' <returns>Encapsulated invocation target.</returns>
    <Browsable(False), DefaultValue(CType(Nothing, String))>
    Public Property SynchronizingObject As ISynchronizeInvoke
      Get
        Return mSynchronizingObject
      End Get
      Set(value As ISynchronizeInvoke)
        mSynchronizingObject = value
      End Set
    End Property
#End Region

#Region "Properties"
    Public Property Modificato As Boolean
      Get
        Return mModificato
      End Get
      Friend Set(value As Boolean)
        ' NoChanges takes priority, so any attempt to mark the instance as modified is turned into
        ' False.
        If mNoChanges Then value = False
        If mModificato <> value Then
          mModificato = value
          ' The asterisk is appended only on the change from False to True, so setting True again
          ' does not stack several asterisks on the title.
          If value Then mFormMain.Text &= "*"
        End If
        ' This runs whenever the flag ends up False, even when it was already False, so the form
        ' title is always restored without the asterisk.
        If Not mModificato Then mFormMain.SetText()
      End Set
    End Property
#End Region

#Region "Construttori"
    ''' <summary>
    ''' Empty names fall back to OPCClient.log and OPCClient.ini in the settings folder.
    ''' </summary>
    Sub New()
      ' Default log file name
      Me.New(String.Empty, String.Empty)
    End Sub

    Sub New(ByVal logFileName As String, ByVal settingFileName As String)
      ' The folder value and the file name are joined without adding a separator.
      If logFileName.IsEmptyOrWhiteSpace Then logFileName = Configurazione.App.CartellaImpostazioni & "OPCClient.log"
      If settingFileName.IsEmptyOrWhiteSpace Then settingFileName = Configurazione.App.CartellaImpostazioni & "OPCClient.ini"

      ' Apertura degli impostazioni
      mSetting = Settings.RestoreOrEmpty(settingFileName)
      ' Called after the settings are loaded because it reads the stored language, and before the
      ' form is built so the form is created under the chosen culture.
      setLanguage()

      ' Creazione della Form principale
      mFormMain = New frmClientOPC(Me)
      ' Creazione del log
      mLogger = New Log("OPC Client Log", logFileName, mFormMain.ctlLogger)
      mFormMain.ctlLogger.Log = mLogger

      ' Impostazioni
      If Setting.SettingsLog IsNot Nothing Then
        mLogger.Impostazioni = Setting.SettingsLog
      End If
      ' Newest entries are shown first.
      mLogger.OrderInverted = True
      mLogger.DateTimeFormat = mSetting.DateTimeFormat.DateTimeMs

      ' Inizializzazione delle collection
      If mServersDA Is Nothing Then mServersDA = New OPCServerDACollection
      If mServersAE Is Nothing Then mServersAE = New OPCServerAECollection

      ' Called last, after the log and the collections are in place.
      mFormMain.Init()
    End Sub

    ''' <summary>
    ''' Library constructor: the language argument overrides the stored one, but setLanguage is not
    ''' called, so the thread culture and the help file stay as they were.
    ''' </summary>
    Sub New(ByVal logFileName As String, ByVal settingFileName As String, ByVal language As Languages, ByVal srvDA As OPCServerDACollection, ByVal srvAE As OPCServerAECollection)
      If logFileName.IsEmptyOrWhiteSpace Then logFileName = Configurazione.App.CartellaImpostazioni & "OPCClient.log"
      If settingFileName.IsEmptyOrWhiteSpace Then settingFileName = Configurazione.App.CartellaImpostazioni & "OPCClient.ini"

      ' Apertura degli impostazioni
      mSetting = Settings.RestoreOrEmpty(settingFileName)
      mSetting.Language = language

      ' Creazione della Form principale
      mFormMain = New frmClientOPC(Me)

      ' Creazione del log
      mLogger = New Log("OPC Client Log", logFileName, mFormMain.ctlLogger)
      mFormMain.ctlLogger.Log = mLogger

      ' Impostazioni
      If Setting.SettingsLog IsNot Nothing Then
        mLogger.Impostazioni = Setting.SettingsLog
      End If
      mLogger.OrderInverted = True

      ' Library mode: closing the form will not write the settings file.
      mIsLib = True

      ' Utilizzo della collection passata
      mServersDA = srvDA
      ' A Nothing argument is replaced by a new empty collection just below.
      mServersAE = srvAE

      ' Se la collection passata è Nothing, la inizializzo
      If mServersDA Is Nothing Then mServersDA = New OPCServerDACollection
      If mServersAE Is Nothing Then mServersAE = New OPCServerAECollection

      mFormMain.Init()
    End Sub

    ''' <summary>
    ''' Builds the settings from the arguments without reading any file; the log file name still
    ''' falls back to the default when it is blank.
    ''' </summary>
    Sub New(ByVal logFileName As String, ByVal settingsLog As ImpostazioniLog, ByVal settingsFinestra As ImpostazioniFinestra, ByVal language As Languages, ByVal dateTimeFormat As DateTimeFormats, ByVal srvDA As OPCServerDACollection, ByVal srvAE As OPCServerAECollection)
      If logFileName.IsEmptyOrWhiteSpace Then logFileName = Configurazione.App.CartellaImpostazioni & "OPCClient.log"

      mSetting = New Settings
      With mSetting
        .Language = language
        .SettingsFinestra = settingsFinestra
        .SettingsLog = settingsLog
        ' Only the format index is copied into the settings' own DateTimeFormats object.
        .DateTimeFormat.Index = dateTimeFormat.Index
      End With

      ' Creazione della Form principale
      mFormMain = New frmClientOPC(Me)

      ' Creazione del log
      mLogger = New Log("OPC Client Log", logFileName, mFormMain.ctlLogger)
      mFormMain.ctlLogger.Log = mLogger

      ' Impostazioni
      If mSetting.SettingsLog IsNot Nothing Then
        mLogger.Impostazioni = mSetting.SettingsLog
      End If
      mLogger.OrderInverted = True
      mLogger.DateTimeFormat = mSetting.DateTimeFormat.DateTimeMs
      mIsLib = True

      ' Utilizzo della collection passata
      mServersDA = srvDA
      mServersAE = srvAE

      ' Se la collection passata è Nothing, la inizializzo
      If mServersDA Is Nothing Then mServersDA = New OPCServerDACollection
      If mServersAE Is Nothing Then mServersAE = New OPCServerAECollection
      ' Init again comes last, after the log and the collections are set up.
      mFormMain.Init()
    End Sub

    ''' <summary>
    ''' English sets the UI culture to "en" and formatting to the invariant culture; any other
    ''' language sets both to it-IT. The help file name is the assembly value followed by EN.CHM or
    ''' IT.CHM.
    ''' </summary>
    Private Sub setLanguage()

      ' Carico il file dell'help appropriato
      If mSetting.Language = Languages.Inglese Then
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en")
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        HTMLHelp = New HTMLHelp(Configurazione.App.Assembly & "EN.CHM")
      Else
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("it-IT")
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")
        HTMLHelp = New HTMLHelp(Configurazione.App.Assembly & "IT.CHM")
      End If

    End Sub
#End Region

    ''' <summary>
    ''' Returns the assembly value followed by .IT.RTF or .EN.RTF, and an empty string for any
    ''' language other than these two.
    ''' </summary>
    Public Function GetLicenseTermsFile() As String

      Dim lFileName As String = String.Empty

      Select Case mSetting.Language
        Case Languages.Italiano
          lFileName = Configurazione.App.Assembly & ".IT.RTF"
        Case Languages.Inglese
          lFileName = Configurazione.App.Assembly & ".EN.RTF"
      End Select

      Return lFileName

    End Function

#Region "Metodi"
    ''' <summary>
    ''' Does nothing if the form does not exist.
    ''' </summary>
    Public Sub OpenProject(ByVal filename As String)

      ' Se la Form è stata creata apro il progetto in essa
      If FormMain IsNot Nothing Then

        FormMain.ApriProgetto(filename)

      End If

    End Sub

    Public Overloads Sub ShowForm(ByVal isDialog As Boolean)

      ' A form that is already visible is only brought to the front, so a second call never opens
      ' a second window or a nested dialog.
      If FormMain.Visible Then
        FormMain.Activate()
      Else
        If isDialog Then
          FormMain.ShowDialog()
        Else
          FormMain.Show()
        End If
      End If

    End Sub

    Overloads Sub ShowForm()
      ShowForm(False)
    End Sub

    Public Sub UpdateLanguage()
      mFormMain.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Cleanup runs only when no other handler has cancelled the close.
    ''' </summary>
    Private Sub FormMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles mFormMain.FormClosing
      If Not e.Cancel Then
        ' Salvataggio impostazioni
        With mSetting
          ' The logger's settings are read here, before Dispose below disposes the logger.
          .SettingsLog = Logger.Impostazioni
          .SettingsFinestra = FormMain.Impostazioni
          .TopMost = FormMain.msStrumentiTopMost.Checked
          If Not mIsLib Then
            ' Recent files are stored and the file is saved only in standalone mode; in library
            ' mode the caller owns the settings.
            .FileRecenti = FormMain.FileRecenti
            .Save()
          End If
        End With

        ' Closing the form ends the lifetime of this instance and raises Disposed.
        Dispose()
      End If
    End Sub

    ''' <summary>
    ''' Brings the DataSet in line with the collection on three levels (servers, groups, items):
    ''' rows whose ID is missing from the collection are deleted, existing rows are updated, and new
    ''' rows are added. For example, if the DataSet holds servers 1, 2 and 3 and the collection
    ''' holds 1, 3 and 4, then row 2 is deleted, rows 1 and 3 are updated and row 4 is added.
    ''' </summary>
    Friend Shared Sub ProjectToDataSet(ByVal lDS As OPCClientSettings, ByVal servers As OPCServerDACollection)
      If lDS Is Nothing Then lDS = New OPCClientSettings
      ' Rimuovo dal DataSet i server non più presenti nella collection
      Dim lServer As OPCServerDA
      ' Rows to delete are first gathered into a list, so the table is not changed while it is
      ' being enumerated.
      Dim lServerDS As OPCClientSettings.ServerOPCRow
      ' Creo una lista dei ServerOPCRow da eliminare
      Dim listaServerOPC As List(Of OPCClientSettings.ServerOPCRow) = New List(Of OPCClientSettings.ServerOPCRow)
      ' Scorro la lista dei server presenti nel DataSet
      For Each lServerDS In lDS.ServerOPC
        ' Se il server non è presente nella collection...
        If Not servers.Contains(lServerDS.ID.ToString) Then
          ' Lo aggiungo alla lista dei ServerOPCRow da eliminare
          listaServerOPC.Add(lServerDS)
        End If
      Next
      ' Scorro la lista dei ServerOPCRow da eliminare
      For Each lServerDS In listaServerOPC
        ' Elimino la riga dal DataSet
        lServerDS.Delete()
      Next
      ' Pulisco la lista
      listaServerOPC.Clear()
      ' Group rows are matched on the group's ClientHandle, and item rows on the item's
      ' ClientHandle.
      Dim lGruppo As OPCGroup
      Dim lGruppoDS As OPCClientSettings.GroupsOPCRow
      Dim lItem As OPCItem
      Dim lItemDS As OPCClientSettings.ItemOPCRow
      ' Scorro la lista dei server presenti nella collection
      For Each lServer In servers
        ' Ricerco il server nel DataSet
        lServerDS = lDS.ServerOPC.FindByID(lServer.ID)

        ' Se il server non è presente lo aggiungo
        If lServerDS Is Nothing Then
          ' The row is created with the server's ID as its key, so a later save finds and updates
          ' it instead of adding it again.
          lServerDS = lDS.ServerOPC.AddServerOPCRow(lServer.ID, lServer.ServerNameProgID, lServer.ServerNode, lServer.LocaleID, lServer.ServerNameGUID, lServer.ServerName)
        Else
          ' Altrimenti lo aggiorno
          lServerDS.ProgID = lServer.ServerNameProgID
          lServerDS.Node = lServer.ServerNode
          lServerDS.LocaleID = lServer.LocaleID
          lServerDS.GUID = lServer.ServerNameGUID
          lServerDS.Name = lServer.ServerName
        End If
        ' Creo una lista dei GroupsOPCRow da eliminare
        Dim listaGruppiOPC As List(Of OPCClientSettings.GroupsOPCRow) = New List(Of OPCClientSettings.GroupsOPCRow)
        ' Scorro la lista dei gruppi presenti nel DataSet
        For Each lGruppoDS In lServerDS.GetGroupsOPCRows
          ' Se il gruppo non è presente nella Collection...
          If Not lServer.Groups.Contains(lGruppoDS.ID.ToString) Then
            ' Aggiungo il gruppo alla lista
            listaGruppiOPC.Add(lGruppoDS)
          End If
        Next
        ' Scorro la lista dei gruppi OPC da eliminare
        For Each lGruppoDS In listaGruppiOPC
          ' Elimino il gruppo dal DataSet
          lGruppoDS.Delete()
        Next
        ' Pulisco la lista
        listaGruppiOPC.Clear()

        ' Scorro la collection dei gruppi OPC
        For Each lGruppo In lServer.Groups
          ' Ricerco il gruppo nel DataSet
          lGruppoDS = lDS.GroupsOPC.FindByID(lGruppo.ClientHandle)

          ' Se il gruppo non è presente lo aggiungo
          If lGruppoDS Is Nothing Then
            ' The new group row is linked to the current server row, and its items are attached to
            ' it below.
            lGruppoDS = lDS.GroupsOPC.AddGroupsOPCRow(lGruppo.ClientHandle, lServerDS, lGruppo.Name, lGruppo.UpdateRate, lGruppo.Deadband, lGruppo.LocaleID, lGruppo.TimeBias, lGruppo.ConnectionType)
          Else
            ' Altrimenti lo aggiorno
            lGruppoDS.Name = lGruppo.Name
            lGruppoDS.UpdateRate = lGruppo.UpdateRate
            lGruppoDS.Deadband = lGruppo.Deadband
            lGruppoDS.LocaleID = lGruppo.LocaleID
            lGruppoDS.TimeBias = lGruppo.TimeBias
            lGruppoDS.ConnectionType = lGruppo.ConnectionType
          End If
          ' Creo una lista degli ItemOPCRow da eliminare
          Dim listaItemsOPC As List(Of OPCClientSettings.ItemOPCRow) = New List(Of OPCClientSettings.ItemOPCRow)
          ' Scorro la lista degli Items presenti nel DataSet
          For Each lItemDS In lGruppoDS.GetItemOPCRows
            ' Se l'Item non è presente nella Collection...
            If Not lGruppo.Items.Contains(lItemDS.ID.ToString) Then
              ' Aggiungo l'Item alla lista
              listaItemsOPC.Add(lItemDS)
            End If
          Next
          ' Scorro la lista degli Items OPC da eliminare
          For Each lItemDS In listaItemsOPC
            ' Elimino l'Item dal DataSet
            lItemDS.Delete()
          Next
          ' Pulisco la lista
          listaItemsOPC.Clear()
          ' Scorro la collection degli Items OPC
          For Each lItem In lGruppo.Items
            ' Ricerco l'item nel DataSet
            Dim mItem As OPCClientSettings.ItemOPCRow = lDS.ItemOPC.FindByID(lItem.ClientHandle)

            ' Se l'Item non è presente lo aggiungo
            If mItem Is Nothing Then
              ' Data types are stored as Short values in the DataSet.
              mItem = lDS.ItemOPC.AddItemOPCRow(lItem.ClientHandle, lGruppoDS, lItem.ItemID, lItem.AccessPath, CShort(lItem.RequestedDataType), CShort(lItem.CanonicalDataType), lItem.AccessRights)
            Else
              ' Altrimenti lo aggiorno
              mItem.ItemID = lItem.ItemID
              mItem.AccessPath = lItem.AccessPath
              mItem.RequestedDataType = CShort(lItem.RequestedDataType)
              ' A zero canonical type does not overwrite a value that is already stored, but a new
              ' row receives whatever the item reports, zero included.
              If lItem.CanonicalDataType <> 0 Then mItem.CanonicalDataType = CShort(lItem.CanonicalDataType)
              mItem.AccessRights = lItem.AccessRights
            End If
          Next
        Next

      Next

    End Sub

    ''' <summary>
    ''' Rebuilds servers, groups and items from the DataSet and appends them to the given collection
    ''' without clearing it first. Each server gets the DataSet ID and the given synchronizing
    ''' object, and its vendor info is left empty.
    ''' </summary>
    Friend Shared Sub DataSetToProject(ByVal lDS As OPCClientSettings, ByVal servers As OPCServerDACollection, Optional ByVal synchronizingObject As ISynchronizeInvoke = Nothing)
      For Each lServerDS As OPCClientSettings.ServerOPCRow In lDS.ServerOPC
        ' The stored GUID text is parsed with New Guid, which throws if the text is not a valid
        ' GUID.
        Dim lServerName = New OPCServerName(lServerDS.ProgID, lServerDS.Name, New Guid(lServerDS.GUID), String.Empty)
        Dim lServerOPC As New OPCServerDA(lServerName, lServerDS.Node) With {.ID = lServerDS.ID, .SynchronizingObject = synchronizingObject}
        servers.Add(lServerOPC)
        For Each lGruppoDS In lServerDS.GetGroupsOPCRows
          Dim lGruppoOPC As OPCGroup
          ' The group is created with its DataSet ID as client handle, which keeps
          ' ProjectToDataSet's matching consistent on the next save.
          lGruppoOPC = lServerOPC.Groups.Add(lGruppoDS.Name, lGruppoDS.UpdateRate, lGruppoDS.Deadband, lGruppoDS.LocaleID, lGruppoDS.TimeBias, lGruppoDS.ID)
          lGruppoOPC.ConnectionType = CType(lGruppoDS.ConnectionType, ConnectionTypes)
          For Each lItemDS In lGruppoDS.GetItemOPCRows
            Dim lItemOPC As OPCItem
            ' The item is created with its DataSet ID as client handle, for the same reason.
            lItemOPC = lGruppoOPC.Items.Add(lItemDS.ItemID, lItemDS.ID)
            lItemOPC.RequestedDataType = CType(CInt(lItemDS.RequestedDataType), System.Runtime.InteropServices.VarEnum)
            lItemOPC.CanonicalDataType = CType(CInt(lItemDS.CanonicalDataType), System.Runtime.InteropServices.VarEnum)
            lItemOPC.AccessPath = lItemDS.AccessPath
            ' An AccessRights column holding null becomes 0 rather than failing the conversion.
            If lItemDS.IsAccessRightsNull Then
              lItemOPC.AccessRights = 0
            Else
              lItemOPC.AccessRights = CType(lItemDS.AccessRights, OPC_ACCESS_RIGHTS)
            End If
          Next
        Next
      Next
    End Sub


#End Region

#Region " IDisposable Support "
    ''' <summary>
    ''' Set before any cleanup, so repeated calls to Dispose do nothing.
    ''' </summary>
    Protected disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not disposedValue Then
        disposedValue = True
        If disposing Then
          ' Only the logger is released, and only on an explicit Dispose call.
          If Logger IsNot Nothing Then Logger.Dispose()
        End If
        ' Raised once per instance, after cleanup.
        RaiseEvent Disposed(Me, EventArgs.Empty)
      End If
    End Sub

#Region " IDisposable Support "
    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
      Dispose(True)
      ' Called after the cleanup has run.
      GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

#Region "Metodi statici"
    ''' <summary>
    ''' Returns an empty collection when the file does not exist; otherwise it loads the XML into a
    ''' fresh DataSet and rebuilds the servers from it.
    ''' </summary>
    Public Shared Function ReadConfigurationXML(ByVal filename As String, Optional ByVal synchronizingObject As ISynchronizeInvoke = Nothing) As OPCServerDACollection
      Dim lServers As New OPCServerDACollection

#If DEBUG Then
      Console.WriteLine("OPCClient.ReadConfigurationXML method BEGIN")
#End If
      If File.Exists(filename) Then
        Dim lOPCClientDS As New OPCClientSettings
        lOPCClientDS.ReadXml(filename)
        DataSetToProject(lOPCClientDS, lServers, synchronizingObject)
      End If
#If DEBUG Then
      Console.WriteLine("OPCClient.ReadConfigurationXML method END")
#End If
      Return lServers
    End Function

    ''' <summary>
    ''' Starts from an empty DataSet, so the file holds exactly the servers in the collection;
    ''' WriteXml replaces any existing file.
    ''' </summary>
    Public Shared Sub WriteConfigurationXML(ByVal filename As String, ByVal OPCServers As OPCServerDACollection)
#If DEBUG Then
      Console.WriteLine("OPCClient.WriteConfigurationXML method BEGIN")
#End If
      Dim lOPCClientDS As New OPCClientSettings
      ProjectToDataSet(lOPCClientDS, OPCServers)
      lOPCClientDS.WriteXml(filename)
      ' Called after the write, once the rows are already on disk.
      lOPCClientDS.AcceptChanges()
#If DEBUG Then
      Console.WriteLine("OPCClient.WriteConfigurationXML method END")
#End If
    End Sub

    ''' <summary>
    ''' Builds the same server, group and item tree as DataSetToProject, but from settings objects;
    ''' it includes vendor info and sets no synchronizing object.
    ''' </summary>
    Public Shared Function LoadServersDA(ByVal settings As List(Of ImpostazioniServerDA)) As OPCServerDACollection
      Dim lServers As New OPCServerDACollection

#If DEBUG Then
      Console.WriteLine("OPCClient.LoadServersDA method BEGIN")
#End If
      For Each srv As ImpostazioniServerDA In settings
        Dim lServerName = New OPCServerName(srv.ProgID, srv.Name, New Guid(srv.Guid), srv.VendorInfo)
        Dim lServerOPC As New OPCServerDA(lServerName, srv.Node) With {.ID = srv.ID}
        lServers.Add(lServerOPC)
        For Each grp As ImpostazioniGruppo In srv.Gruppi
          Dim lGruppoOPC As OPCGroup
          ' The stored ClientHandle becomes the group's handle, so handles stay stable across save
          ' and load.
          lGruppoOPC = lServerOPC.Groups.Add(grp.Name, grp.UpdateRate, grp.Deadband, grp.LocaleID, grp.TimeBias, grp.ClientHandle)
          lGruppoOPC.ConnectionType = grp.ConnectionType
          For Each itm As ImpostazioniItem In grp.Items
            Dim lItemOPC As OPCItem
            lItemOPC = lGruppoOPC.Items.Add(itm.ItemID, itm.ClientHandle)
            lItemOPC.CanonicalDataType = CType(CInt(itm.CanonicalDataType), System.Runtime.InteropServices.VarEnum)
            lItemOPC.RequestedDataType = CType(CInt(itm.RequestedDataType), System.Runtime.InteropServices.VarEnum)
            lItemOPC.AccessPath = itm.AccessPath
            lItemOPC.AccessRights = itm.AccessRights
          Next
        Next
      Next
#If DEBUG Then
      Console.WriteLine("OPCClient.LoadServersDA method END")
#End If
      Return lServers
    End Function


    ''' <summary>
    ''' For each AE server it restores filters, categories, base area and conditions, and then adds
    ''' the subscriptions.
    ''' </summary>
    Public Shared Function LoadServersAE(ByVal settings As List(Of ImpostazioniServerAE)) As OPCServerAECollection
      Dim lServers As New OPCServerAECollection

#If DEBUG Then
      Console.WriteLine("OPCClient.LoadServersAE method BEGIN")
#End If
      For Each srv As ImpostazioniServerAE In settings
        Dim lServerName = New OPCServerName(srv.ProgID, srv.Name, New Guid(srv.Guid), srv.VendorInfo)
        Dim lServerOPC As New OPCServerAE(lServerName, srv.Node) With {.ID = srv.ID, .AvailableFilters = srv.AvailableFilters}
        lServerOPC.Categories.AddRange(srv.AvailableCategories)
        lServerOPC.BaseArea = srv.BaseArea
        lServerOPC.Conditions.AddRange(srv.Conditions)
        lServers.Add(lServerOPC)
        For Each sub_ As ImpostazioniSottoscrizione In srv.Sottoscrizioni
          ' Add returns the new subscription, and its Filters are set from the stored ones.
          lServerOPC.Subscriptions.Add(sub_.Name, sub_.BufferTime, sub_.MaxSize, sub_.ClientHandle).Filters = sub_.Filters
        Next
      Next
#If DEBUG Then
      Console.WriteLine("OPCClient.LoadServersAE method END")
#End If
      Return lServers
    End Function

    ''' <summary>
    ''' Produces one settings object per server; what gets captured is decided by the
    ''' ImpostazioniServerDA constructor.
    ''' </summary>
    Public Shared Function SaveServersDA(ByVal collection As OPCServerDACollection) As List(Of ImpostazioniServerDA)
      Dim lServers As New List(Of ImpostazioniServerDA)
#If DEBUG Then
      Console.WriteLine("OPCClient.SaveServersDA method BEGIN")
#End If
      For Each srv As OPCServerDA In collection
        lServers.Add(New ImpostazioniServerDA(srv))
      Next
#If DEBUG Then
      Console.WriteLine("OPCClient.SaveServersDA method END")
#End If
      Return lServers
    End Function

    ''' <summary>
    ''' Produces one settings object per AE server, in collection order.
    ''' </summary>
    Public Shared Function SaveServersAE(ByVal collection As OPCServerAECollection) As List(Of ImpostazioniServerAE)
      Dim lServers As New List(Of ImpostazioniServerAE)
#If DEBUG Then
      Console.WriteLine("OPCClient.SaveServersAE method BEGIN")
#End If
      For Each srv As OPCServerAE In collection
        lServers.Add(New ImpostazioniServerAE(srv))
      Next
#If DEBUG Then
      Console.WriteLine("OPCClient.SaveServersAE method END")
#End If
      Return lServers
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Serializable project settings read and written through SerializeUtil; it implements
  ''' IConfigurationFile so the file carries version and assembly information.
  ''' </summary>
  Public Class Project
    Implements IConfigurationFile

    ''' <summary>
    ''' Written into every new ConfigurationInfo as the format version.
    ''' </summary>
    Private Const CONFIGURATION_VERSION As Integer = 1

    Private mConfigurationInfo As ConfigurationInfo
    Private mSettingsLog As ImpostazioniLog
    Private mSettingsFinestra As ImpostazioniFinestra
    Private mSettingsServersDA As List(Of ImpostazioniServerDA)
    Private mSettingsServersAE As List(Of ImpostazioniServerAE)
    Private mDateTimeFormat As DateTimeFormats = New DateTimeFormats

    Public Sub New()
      Dim lAssemblyAttributes As New AssemblyAttributes(Reflection.Assembly.GetExecutingAssembly())
      ' Stamps the version constant together with the executing assembly's title and version.
      mConfigurationInfo = New ConfigurationInfo(CONFIGURATION_VERSION, lAssemblyAttributes.Title, lAssemblyAttributes.Version)
    End Sub

    Public ReadOnly Property ConfigurationInfo As ConfigurationInfo Implements IConfigurationFile.ConfigurationInfo
      Get
        Return mConfigurationInfo
      End Get
    End Property

    ''' <summary>
    ''' Lets the configuration infrastructure replace the info, for example with the values read
    ''' from a file.
    ''' </summary>
    Public Sub SetConfigurationInfo(ByVal ci As ConfigurationInfo) Implements IConfigurationFile.SetConfigurationInfo
      mConfigurationInfo = ci
    End Sub

    Public Shared Function ReadFromFile(ByVal fileName As String) As Project
      ' The result of SerializeUtil.ReadFromFile is cast to Project.
      Return CType(SerializeUtil.ReadFromFile(fileName, GetType(Project)), Project)
    End Function

    Public Sub WriteToFile(ByVal fileName As String)
      SerializeUtil.WriteToFile(fileName, Me)
    End Sub

    Public Property SettingsLog As ImpostazioniLog
      Get
        Return mSettingsLog
      End Get
      Set(value As ImpostazioniLog)
        ' Every log setting assigned here is forced to inverted list order, to match the
        ' OrderInverted setting used for the client log.
        value.OrdineLVInvertito = True
        mSettingsLog = value
      End Set
    End Property
    Public Property SettingsFinestra As ImpostazioniFinestra
      Get
        Return mSettingsFinestra
      End Get
      Set(value As ImpostazioniFinestra)
        mSettingsFinestra = value
      End Set
    End Property
    Public ReadOnly Property SettingsServersDA As List(Of ImpostazioniServerDA)
      Get
        ' Created on first access, so this property never returns Nothing.
        If mSettingsServersDA Is Nothing Then mSettingsServersDA = New List(Of ImpostazioniServerDA)
        Return mSettingsServersDA
      End Get
    End Property
    Public ReadOnly Property SettingsServersAE As List(Of ImpostazioniServerAE)
      Get
        ' Created on first access in the same way as the DA list.
        If mSettingsServersAE Is Nothing Then mSettingsServersAE = New List(Of ImpostazioniServerAE)
        Return mSettingsServersAE
      End Get
    End Property

    Public Property DateTimeFormat As DateTimeFormats
      Get
        Return mDateTimeFormat
      End Get
      Set(value As DateTimeFormats)
        mDateTimeFormat = value
      End Set
    End Property

  End Class

End Namespace
