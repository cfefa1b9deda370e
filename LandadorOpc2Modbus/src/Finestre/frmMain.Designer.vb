Namespace Finestre
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents msAiuto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiutoGuida As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiutoSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msAiutoRegistrazione As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msAiutoAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts As System.Windows.Forms.ToolStrip
    Friend WithEvents tsNuovo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsApri As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSalva As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsConnessione As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsDispositivo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsVariabileDA As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsTaglia As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsCopia As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsIncolla As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsElimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsProperty As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsEsci As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents grdVariabili As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents msFileEsporta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiItaliano As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msStrumentiInglese As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bsCommand As System.Windows.Forms.BindingSource
    Friend WithEvents tpModbus As System.Windows.Forms.TabPage
    Friend WithEvents tpGenerale As System.Windows.Forms.TabPage
    Friend WithEvents cmNiVisualizza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmNiNascondi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmNiSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmNiEsci As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NI As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmNI As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CultureManager1 As Landador.Utils.CultureManager
    Friend WithEvents Timer1Secondo As System.Windows.Forms.Timer
    Friend WithEvents cmsTV As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmTaglia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmCopia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmIncolla As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmElimina As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmProprietà As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmConnessione As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmDispositivo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmVariabileDA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctlMA As Landador.ModbusUI.ctlMemoryArea
    Friend WithEvents tsCmbView As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents bsVariable As System.Windows.Forms.BindingSource
End Class
End Namespace
