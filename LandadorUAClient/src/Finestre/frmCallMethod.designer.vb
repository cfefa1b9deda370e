Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCallMethod
   Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCallMethod))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRichiama = New System.Windows.Forms.Button()
        Me.lblOutput = New System.Windows.Forms.Label()
        Me.lblInput = New System.Windows.Forms.Label()
        Me.grdInput = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsInputArgument = New System.Windows.Forms.BindingSource(Me.components)
        Me.grdOutput = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsOutputArgument = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblResultLbl = New System.Windows.Forms.Label()
        Me.lblResult = New System.Windows.Forms.Label()
        CType(Me.grdInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsInputArgument, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsOutputArgument, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Name = "btnClose"
        '
        'btnRichiama
        '
        resources.ApplyResources(Me.btnRichiama, "btnRichiama")
        Me.btnRichiama.Name = "btnRichiama"
        '
        'lblOutput
        '
        resources.ApplyResources(Me.lblOutput, "lblOutput")
        Me.lblOutput.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOutput.ForeColor = System.Drawing.SystemColors.Window
        Me.lblOutput.Name = "lblOutput"
        '
        'lblInput
        '
        resources.ApplyResources(Me.lblInput, "lblInput")
        Me.lblInput.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblInput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInput.ForeColor = System.Drawing.SystemColors.Window
        Me.lblInput.Name = "lblInput"
        '
        'grdInput
        '
        resources.ApplyResources(Me.grdInput, "grdInput")
        Me.grdInput.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdInput.AutoGenerateColumns = False
        Me.grdInput.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.grdInput.DataSource = Me.bsInputArgument
        Me.grdInput.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.grdInput.ExtendLastCol = True
        Me.grdInput.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdInput.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.grdInput.Name = "grdInput"
        Me.grdInput.Rows.Count = 1
        Me.grdInput.Rows.DefaultSize = 18
        Me.grdInput.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grdInput.ShowCellLabels = True
        Me.grdInput.StyleInfo = resources.GetString("grdInput.StyleInfo")
        Me.grdInput.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'bsInputArgument
        '
        Me.bsInputArgument.DataSource = GetType(Opc.Ua.Argument)
        '
        'grdOutput
        '
        resources.ApplyResources(Me.grdOutput, "grdOutput")
        Me.grdOutput.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grdOutput.AllowEditing = False
        Me.grdOutput.AutoGenerateColumns = False
        Me.grdOutput.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.grdOutput.DataSource = Me.bsOutputArgument
        Me.grdOutput.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.grdOutput.ExtendLastCol = True
        Me.grdOutput.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.grdOutput.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
        Me.grdOutput.Name = "grdOutput"
        Me.grdOutput.Rows.Count = 1
        Me.grdOutput.Rows.DefaultSize = 18
        Me.grdOutput.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grdOutput.ShowCellLabels = True
        Me.grdOutput.StyleInfo = resources.GetString("grdOutput.StyleInfo")
        Me.grdOutput.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'bsOutputArgument
        '
        Me.bsOutputArgument.DataSource = GetType(Opc.Ua.Argument)
        '
        'lblResultLbl
        '
        resources.ApplyResources(Me.lblResultLbl, "lblResultLbl")
        Me.lblResultLbl.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblResultLbl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblResultLbl.ForeColor = System.Drawing.SystemColors.Window
        Me.lblResultLbl.Name = "lblResultLbl"
        '
        'lblResult
        '
        resources.ApplyResources(Me.lblResult, "lblResult")
        Me.lblResult.BackColor = System.Drawing.SystemColors.Window
        Me.lblResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblResult.Name = "lblResult"
        '
        'frmCallMethod
        '
        Me.AcceptButton = Me.btnRichiama
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.lblResult)
        Me.Controls.Add(Me.lblResultLbl)
        Me.Controls.Add(Me.grdOutput)
        Me.Controls.Add(Me.grdInput)
        Me.Controls.Add(Me.lblOutput)
        Me.Controls.Add(Me.lblInput)
        Me.Controls.Add(Me.btnRichiama)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCallMethod"
        Me.ShowInTaskbar = False
        CType(Me.grdInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsInputArgument, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdOutput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsOutputArgument, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnRichiama As System.Windows.Forms.Button
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents lblInput As System.Windows.Forms.Label
    Friend WithEvents grdInput As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents grdOutput As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsInputArgument As System.Windows.Forms.BindingSource
    Friend WithEvents bsOutputArgument As System.Windows.Forms.BindingSource
    Friend WithEvents lblResultLbl As System.Windows.Forms.Label
    Friend WithEvents lblResult As System.Windows.Forms.Label
End Class
End Namespace
