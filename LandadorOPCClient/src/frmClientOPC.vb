' Option Explicit On makes every variable need a declaration. The rest declares the controls and
' per-window state of the OPC client's main form. Its layout is a left and a right panel around a
' splitter, with a connection tree, a tab control, and menu and status items. WithEvents on the
' controls lets handler methods bind to them through Handles clauses. The private fields keep
' state such as the selected tree node, grid items, filter text and an integer left, top, width
' and height set.
Option Explicit On

Imports Landador.McLog
Imports Landador.McLog.LoggerControl
Imports Landador.Configurazione
Imports Landador.OPC
Imports System.ComponentModel
Imports Landador.OPC.Cliente
Imports Landador.Utils
Imports System.Windows.Forms

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmClientOPC
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Timer1Secondo As System.Windows.Forms.Timer
    Friend WithEvents pnlSX As System.Windows.Forms.Panel
    Friend WithEvents Splitter As System.Windows.Forms.Splitter
    Friend WithEvents pnlDX As System.Windows.Forms.Panel
    ''' <summary>
    ''' Controlli resolves through the enclosing Landador namespace. The OPC controls below are in
    ''' Landador.OPC.Controlli and need their full names to resolve there.
    ''' </summary>
    Friend WithEvents tvConnessioni As Controlli.TreeViewEx
    Private WithEvents TabControl As Controlli.TabControlEx
    Private WithEvents tpOPCServer As System.Windows.Forms.TabPage
    Friend WithEvents MyImageList1 As Landador.Controlli.MyIconImageList
    Friend WithEvents msStrumentiTopMost As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msAiutoUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents slVer As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents msStrumentiOpzioni As ToolStripMenuItem

    ''' <summary>
    ''' Second set of left, top, width and height values, kept apart from the form's own Left, Top,
    ''' Width and Height properties.
    ''' </summary>
    Private mLeft2 As Integer
    Private mTop2 As Integer
    Private mWidth2 As Integer
    Private mHeight2 As Integer

    Private Const NO_NAME As String = "__NO_NAME__"
    Private mGlobalGridItems As ListGridItem
    Private mSelectedNode As TreeNode
    Private mIsResizeColumn As Boolean
    Private mRefreshGridEnabled As Boolean
    Private mClicks As Integer
    Private mNomeFile As String
    Private mOPCClientGUI As OPCClientGUI
    Private mAttibutiAssembly As AssemblyAttributes
    Private mFilter As String

    ' Mappa una connessione/gruppo o item con l'icona che lo rappresenta.
    Private mImgItemMap As Hashtable

    ''' <summary>
    ''' Fixed limit of 20 for the recent-files list.
    ''' </summary>
    Private Const MAX_FILE_RECENTI As Integer = 20
    ''' <summary>
    ''' Holding the delegate in a field lets one instance be reused, since RemoveHandler only
    ''' detaches a delegate equal to the one that was added.
    ''' </summary>
    Private mEventHandlerFileRecenti As EventHandler
End Class
