Imports Landador.OPC.Controlli
Imports System

Partial Class frmClientOPC
    Inherits System.Windows.Forms.Form

    Private WithEvents tpBrowsing As System.Windows.Forms.TabPage
    Private WithEvents tpItemDA As System.Windows.Forms.TabPage
    Private WithEvents tpErrori As System.Windows.Forms.TabPage
    Friend WithEvents ilImmagini As System.Windows.Forms.ImageList

    Friend WithEvents ctlLogger As Landador.McLog.LoggerControl
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents NetBrowse As OPCNetBrowse
    Friend WithEvents ctlBrowseDA As OPCBrowseDA
    Friend WithEvents gridItemDA As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsListGridItem As System.Windows.Forms.BindingSource
    Friend WithEvents CultureManager1 As Landador.Utils.CultureManager
    Friend WithEvents ctlBrowseAE As Landador.OPC.Controlli.OPCBrowseAE
    Private WithEvents tpEventi As System.Windows.Forms.TabPage
    Friend WithEvents grdEventi As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsEventNotification As System.Windows.Forms.BindingSource
    Private WithEvents tpConditions As System.Windows.Forms.TabPage
    Friend WithEvents grdConditions As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsCondition As System.Windows.Forms.BindingSource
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

    Friend WithEvents msModificaAddGruppo As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msModificaAddItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msModificaElimina As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msEditSep1 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents msModificaProprietà As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msSessione As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msSessioneAvvia As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msSessioneAvvia2 As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msSessioneConnetti As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents msSessioneConnetti2 As System.Windows.Forms.ToolStripMenuItem

End Class
