Namespace Finestre
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents msAddVariabileAE As ToolStripMenuItem
    Friend WithEvents tsOPC As ToolStripButton
    Friend WithEvents cmVariabileAE As ToolStripMenuItem
    Friend WithEvents tsVariabileAE As ToolStripButton
    Friend WithEvents msAddVariabili As ToolStripMenuItem
    Friend WithEvents tsVariabili As ToolStripButton
    Friend WithEvents msAddSep1 As ToolStripSeparator
    Friend WithEvents MyImageList1 As Landador.Controlli.IconImageList
End Class
End Namespace
