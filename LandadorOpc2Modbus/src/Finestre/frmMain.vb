' Partial main window form that keeps the editing state of the open project and drives the
' recent-projects submenu under the File menu. Each recent entry is a menu item whose text is a
' two-digit position, a dash separator and the full path. FileRecenti reads and loads that list,
' aggiornaFileRecenti moves a just-used path to the top, and clicking an entry strips the
' five-character prefix and hands the path to fileApri. The entries created here all share one
' Click delegate, which is detached before an entry is removed. The form also exposes its logger
' control through IModbusSlaveForm.
Imports Landador.Modbus
Imports Landador.Logger
Imports System.IO
Imports Landador.ModbusUI
Imports Landador.MCUtility
Imports Landador.IniFile
Imports Landador.ModbusSlaveUI
Imports Landador.McLog

Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ILandadorFormMain, ModbusUI.IModbusSlaveForm

#Region "Variabili membro"
    ''' <summary>
    ''' Sentinel kept in mNomeFile while no file is open, so "no file" is a comparable string value
    ''' rather than Nothing.
    ''' </summary>
    Private Const NO_NAME As String = "__NO_NAME__"

    ''' <summary>
    ''' Applicazione principale.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mLandadorApplication As LandadorApplication

    ''' <summary>
    ''' File correntemente aperto.
    ''' Per nessun file è NO_NAME.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mNomeFile As String = NO_NAME

    ''' <summary>
    ''' Elenco degli appunti.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mAppunti As New ArrayList

    ''' <summary>
    ''' Numero di clicks effettuati per le liste.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mClicks As Integer

    ''' <summary>
    ''' Flag per indicare che sono in fase di ridimensionamento colonne.
    ''' </summary>
    ''' <remarks></remarks>
    Dim mIsColumnResizing As Boolean = False

    ''' <summary>
    ''' Banco immagini.
    ''' </summary>
    Dim mImgVariableMap As New Hashtable

    Dim mLeft2 As Integer
    Dim mTop2 As Integer
    Dim mWidth2 As Integer
    Dim mHeight2 As Integer
    Dim mSettingsReaded As Boolean = False
    Dim mStatoFinestra As FormWindowState = FormWindowState.Normal
    Dim mOraUltimoRefreshGrid As Date

    Private mModbusSlaveApplication As ModbusSlaveApplication

    ''' <summary>
    ''' File dialog filter in the description|pattern form, limiting the choice to .csv files.
    ''' </summary>
    Const FilterCSV As String = "File CSV (*.csv)|*.csv"
    ''' <summary>
    ''' Header row for CSV import and export: eight field names joined by IMP_EXP_SEP.
    ''' </summary>
    Private Const IMP_EXP_INTESTAZIONE As String = "Name;RefreshTime;Tipo;Indirizzo;TipoDati;Bit;Attivo;Description"
    Private Const IMP_EXP_SEP As String = ";"

    Dim mVariables As New List(Of Variable)

    Dim mSortingCol As Integer

#End Region

#Region "Controlli"

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlSx As System.Windows.Forms.Panel
    Friend WithEvents TV As Landador.Controlli.TreeViewEx
    Friend WithEvents Splitter As System.Windows.Forms.Splitter
    Friend WithEvents TabControl As Landador.Controlli.TabControlEx
    Friend WithEvents tpVariabili As System.Windows.Forms.TabPage
    Friend WithEvents tpLog As System.Windows.Forms.TabPage
    Friend WithEvents mnuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents msFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileNuovo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileApri As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSalva As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSalvaConNome As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msFileProgettiRecenti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msFileImporta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msFileEsci As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEditTaglia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEditCopia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEditIncolla As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEditSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msEditProprietà As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msEditElimina As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAddConnessione As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAddDispositivo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAddVariabileDA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumenti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiOpzioni As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiOpzioniDebug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msStrumentiAvvio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiUltimoProgetto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msStrumentiRidotto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ss As System.Windows.Forms.StatusStrip
    Friend WithEvents slSimulation As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents slData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents slOra As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ctlLogger As Landador.McLog.LoggerControl
    Friend WithEvents msAddOPC_DA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAddVariabileUA As ToolStripMenuItem
    Friend WithEvents msAddOPC_UA As ToolStripMenuItem
    Friend WithEvents msAddSep2 As ToolStripSeparator
    Friend WithEvents tsVariabileUA As ToolStripButton
    Friend WithEvents tsSep1a As ToolStripSeparator
    Friend WithEvents tsOPC_UA As ToolStripButton
    Friend WithEvents msStrumentiTopMost As ToolStripMenuItem
    Friend WithEvents msAiutoUpdate As ToolStripMenuItem
    Friend WithEvents slVer As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmVariabileUA As System.Windows.Forms.ToolStripMenuItem

#End Region

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit Dispose (disposing True); with
        ' False the managed objects are left alone, and the base class is called in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' InitializeComponent runs first so every designer control exists before the application
    ''' reference is stored.
    ''' </summary>
    Public Sub New(ByVal ma As LandadorApplication)
        InitializeComponent()
        mLandadorApplication = ma
    End Sub

    ''' <summary>
    ''' Exposes ctlLogger as the log sink required by IModbusSlaveForm.
    ''' </summary>
    Public ReadOnly Property LogControl() As ILogControl Implements ModbusUI.IModbusSlaveForm.LogControl
        Get
            Return ctlLogger
        End Get
    End Property

#Region "File recenti"

    ''' <summary>
    ''' Upper bound on recent entries; at 20 the position always fits the two-digit format, which
    ''' keeps the prefix exactly five characters long.
    ''' </summary>
    Const MAX_FILE_RECENTI As Integer = 20
    ''' <summary>
    ''' One delegate instance is shared by all recent items so that RemoveHandler detaches the same
    ''' handler that AddHandler attached.
    ''' </summary>
    Dim mEventHandlerFileRecenti As EventHandler = AddressOf msFileRecentiClick

    ''' <summary>
    ''' Builds "NN - path"; for example, 3 and C:\p.xml give "03 - C:\p.xml". The prefix is five
    ''' characters, which is why the callers use Substring(5) to recover the path.
    ''' </summary>
    Private Function getFileRecenteText(ByVal i As Integer, ByVal nomefile As String) As String
        Return i.ToString("00") & " - " & nomefile
    End Function

    Public Property FileRecenti() As List(Of String)
        Get
            Dim lsFileRecenti As New List(Of String)
            With msFileProgettiRecenti.DropDownItems
                For i As Integer = 0 To .Count - 1
                    ' Drops the "NN - " prefix to return bare paths in menu order.
                    lsFileRecenti.Add(.Item(i).Text.Substring(5))
                Next
            End With
            Return lsFileRecenti
        End Get
        Set(ByVal Value As List(Of String))
            '
            ' L'inserimento viene fatto dalla cima
            '
            If Not Value Is Nothing Then
                ' i counts only accepted paths, so skipped entries leave no gap in the numbering.
                Dim i As Integer = 0
                Dim mi As ToolStripMenuItem
                Dim nomefile As String
                With msFileProgettiRecenti.DropDownItems
                    For n As Integer = 0 To Value.Count - 1
                        nomefile = Value(n).ToString
                        ' Empty paths and files no longer present on disk are skipped.
                        If nomefile.Length > 0 AndAlso File.Exists(nomefile) Then
                            mi = New ToolStripMenuItem
                            mi.Text = getFileRecenteText(i + 1, nomefile)
                            AddHandler mi.Click, mEventHandlerFileRecenti
                            ' Inserting at i keeps the loaded order and places the loaded items
                            ' above any items already in the submenu, which are neither removed
                            ' nor renumbered here.
                            .Insert(i, mi)
                            i += 1
                        End If
                    Next
                End With
            End If
        End Set
    End Property

    Private Sub aggiornaFileRecenti(ByVal nomeFile As String)
        Dim i As Integer
        Dim mi As ToolStripMenuItem
        With msFileProgettiRecenti.DropDownItems
            mi = New ToolStripMenuItem
            mi.Text = getFileRecenteText(1, nomeFile)
            AddHandler mi.Click, mEventHandlerFileRecenti
            ' The new path goes on top as number 01, which shifts every older item down by one
            ' index.
            .Insert(0, mi)
            '
            'Se è già presente lo elimina
            '
            For i = .Count - 1 To 1 Step -1
                ' After the shift, an old entry sits at an index equal to its old number, so a
                ' duplicate of nomeFile matches getFileRecenteText(i, nomeFile). Walking backwards
                ' keeps RemoveAt from skipping items. Example: [01 - a, 02 - b] after opening b
                ' becomes [01 - b, 01 - a, 02 - b], and the entry at index 2 matches and is
                ' removed.
                If .Item(i).Text = getFileRecenteText(i, nomeFile) Then
                    RemoveHandler .Item(i).Click, mEventHandlerFileRecenti
                    .RemoveAt(i)
                End If
            Next

            ' Renumbers the items below the top from 02 onward, so the example ends as [01 - b, 02
            ' - a].
            For i = 1 To .Count - 1
                .Item(i).Text = getFileRecenteText(i + 1, .Item(i).Text.Substring(5))
            Next
            ' Trims at most one entry: a list of 20 that a new path grows to 21 loses its oldest
            ' item, at index 20.
            If .Count = MAX_FILE_RECENTI + 1 Then
                RemoveHandler .Item(MAX_FILE_RECENTI).Click, mEventHandlerFileRecenti
                .RemoveAt(MAX_FILE_RECENTI)
            End If
        End With
    End Sub

    Private Sub msFileRecentiClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Recovers the path by removing the five-character prefix, then opens that file.
        Dim nomeFile As String = CType(sender, ToolStripMenuItem).Text.Substring(5)
        fileApri(nomeFile)
    End Sub

#End Region

End Class

End Namespace
