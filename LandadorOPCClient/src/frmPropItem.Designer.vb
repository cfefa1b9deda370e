<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropItem
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents gbProperty As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblItemID As Landador.Controlli.LabelEx
    Friend WithEvents lblClientHandleLbl As Landador.Controlli.LabelEx
    Friend WithEvents lblServerHandleLbl As Landador.Controlli.LabelEx
    Friend WithEvents lblServerHandle As System.Windows.Forms.Label
    Friend WithEvents lblClientHandle As System.Windows.Forms.Label
    Friend WithEvents txtItemID As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblAccessRights As System.Windows.Forms.Label
    Friend WithEvents lblAccessRightsLbl As Landador.Controlli.LabelEx
    Friend WithEvents lblCanonicalDataType As System.Windows.Forms.Label
    Friend WithEvents lblCanonicalDataTypeLbl As Landador.Controlli.LabelEx
    Friend WithEvents lblDataTypeRequest As Landador.Controlli.LabelEx
    Friend WithEvents cmbDataTypeRequest As Landador.Controlli.ComboBoxEx2
    Friend WithEvents DS As DataTypeDS
    Friend WithEvents txtAccessPath As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblAccessPath As System.Windows.Forms.Label
    Friend WithEvents lvProp As Landador.Controlli.ListViewEx
    Friend WithEvents chID As System.Windows.Forms.ColumnHeader
    Friend WithEvents chValore As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDescrizione As System.Windows.Forms.ColumnHeader

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropItem))
        Me.gbProperty = New Landador.Controlli.GroupBoxEx()
        Me.txtAccessPath = New Landador.Controlli.RegExTextBox2()
        Me.lblAccessPath = New System.Windows.Forms.Label()
        Me.cmbDataTypeRequest = New Landador.Controlli.ComboBoxEx2()
        Me.DS = New Landador.DataTypeDS()
        Me.lblDataTypeRequest = New Landador.Controlli.LabelEx()
        Me.lblCanonicalDataType = New System.Windows.Forms.Label()
        Me.lblCanonicalDataTypeLbl = New Landador.Controlli.LabelEx()
        Me.lblAccessRights = New System.Windows.Forms.Label()
        Me.lblAccessRightsLbl = New Landador.Controlli.LabelEx()
        Me.txtItemID = New Landador.Controlli.RegExTextBox2()
        Me.lblServerHandle = New System.Windows.Forms.Label()
        Me.lblClientHandle = New System.Windows.Forms.Label()
        Me.lblServerHandleLbl = New Landador.Controlli.LabelEx()
        Me.lblClientHandleLbl = New Landador.Controlli.LabelEx()
        Me.lblItemID = New Landador.Controlli.LabelEx()
        Me.lvProp = New Landador.Controlli.ListViewEx()
        Me.chID = New System.Windows.Forms.ColumnHeader()
        Me.chDescrizione = New System.Windows.Forms.ColumnHeader()
        Me.chValore = New System.Windows.Forms.ColumnHeader()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.gbProperty.SuspendLayout()
        CType(Me.DS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbProperty
        '
        resources.ApplyResources(Me.gbProperty, "gbProperty")
        Me.gbProperty.Controls.Add(Me.txtAccessPath)
        Me.gbProperty.Controls.Add(Me.lblAccessPath)
        Me.gbProperty.Controls.Add(Me.cmbDataTypeRequest)
        Me.gbProperty.Controls.Add(Me.lblDataTypeRequest)
        Me.gbProperty.Controls.Add(Me.lblCanonicalDataType)
        Me.gbProperty.Controls.Add(Me.lblCanonicalDataTypeLbl)
        Me.gbProperty.Controls.Add(Me.lblAccessRights)
        Me.gbProperty.Controls.Add(Me.lblAccessRightsLbl)
        Me.gbProperty.Controls.Add(Me.txtItemID)
        Me.gbProperty.Controls.Add(Me.lblServerHandle)
        Me.gbProperty.Controls.Add(Me.lblClientHandle)
        Me.gbProperty.Controls.Add(Me.lblServerHandleLbl)
        Me.gbProperty.Controls.Add(Me.lblClientHandleLbl)
        Me.gbProperty.Controls.Add(Me.lblItemID)
        Me.gbProperty.Name = "gbProperty"
        Me.gbProperty.TabStop = False
        '
        'txtAccessPath
        '
        resources.ApplyResources(Me.txtAccessPath, "txtAccessPath")
        Me.txtAccessPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAccessPath.Name = "txtAccessPath"
        Me.txtAccessPath.Pattern = ""
        '
        'lblAccessPath
        '
        resources.ApplyResources(Me.lblAccessPath, "lblAccessPath")
        Me.lblAccessPath.Name = "lblAccessPath"
        '
        'cmbDataTypeRequest
        '
        Me.cmbDataTypeRequest.DataSource = Me.DS.DataType
        Me.cmbDataTypeRequest.DisplayMember = "Str"
        Me.cmbDataTypeRequest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDataTypeRequest, "cmbDataTypeRequest")
        Me.cmbDataTypeRequest.Name = "cmbDataTypeRequest"
        Me.cmbDataTypeRequest.ValueMember = "ID"
        '
        'DS
        '
        Me.DS.DataSetName = "DataTypeDS"
        Me.DS.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DS.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'lblDataTypeRequest
        '
        resources.ApplyResources(Me.lblDataTypeRequest, "lblDataTypeRequest")
        Me.lblDataTypeRequest.Name = "lblDataTypeRequest"
        '
        'lblCanonicalDataType
        '
        Me.lblCanonicalDataType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblCanonicalDataType, "lblCanonicalDataType")
        Me.lblCanonicalDataType.Name = "lblCanonicalDataType"
        '
        'lblCanonicalDataTypeLbl
        '
        resources.ApplyResources(Me.lblCanonicalDataTypeLbl, "lblCanonicalDataTypeLbl")
        Me.lblCanonicalDataTypeLbl.Name = "lblCanonicalDataTypeLbl"
        '
        'lblAccessRights
        '
        Me.lblAccessRights.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblAccessRights, "lblAccessRights")
        Me.lblAccessRights.Name = "lblAccessRights"
        '
        'lblAccessRightsLbl
        '
        resources.ApplyResources(Me.lblAccessRightsLbl, "lblAccessRightsLbl")
        Me.lblAccessRightsLbl.Name = "lblAccessRightsLbl"
        '
        'txtItemID
        '
        resources.ApplyResources(Me.txtItemID, "txtItemID")
        Me.txtItemID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtItemID.Name = "txtItemID"
        Me.txtItemID.Pattern = ""
        '
        'lblServerHandle
        '
        resources.ApplyResources(Me.lblServerHandle, "lblServerHandle")
        Me.lblServerHandle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblServerHandle.Name = "lblServerHandle"
        '
        'lblClientHandle
        '
        resources.ApplyResources(Me.lblClientHandle, "lblClientHandle")
        Me.lblClientHandle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblClientHandle.Name = "lblClientHandle"
        '
        'lblServerHandleLbl
        '
        resources.ApplyResources(Me.lblServerHandleLbl, "lblServerHandleLbl")
        Me.lblServerHandleLbl.Name = "lblServerHandleLbl"
        '
        'lblClientHandleLbl
        '
        resources.ApplyResources(Me.lblClientHandleLbl, "lblClientHandleLbl")
        Me.lblClientHandleLbl.Name = "lblClientHandleLbl"
        '
        'lblItemID
        '
        resources.ApplyResources(Me.lblItemID, "lblItemID")
        Me.lblItemID.Name = "lblItemID"
        '
        'lvProp
        '
        resources.ApplyResources(Me.lvProp, "lvProp")
        Me.lvProp.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chID, Me.chDescrizione, Me.chValore})
        Me.lvProp.GridLines = True
        Me.lvProp.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvProp.HideSelection = False
        Me.lvProp.Name = "lvProp"
        Me.lvProp.OwnerDraw = True
        Me.lvProp.UseCompatibleStateImageBehavior = False
        Me.lvProp.View = System.Windows.Forms.View.Details
        '
        'chID
        '
        resources.ApplyResources(Me.chID, "chID")
        '
        'chDescrizione
        '
        resources.ApplyResources(Me.chDescrizione, "chDescrizione")
        '
        'chValore
        '
        resources.ApplyResources(Me.chValore, "chValore")
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'frmPropItem
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.lvProp)
        Me.Controls.Add(Me.gbProperty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropItem"
        Me.ShowInTaskbar = False
        Me.gbProperty.ResumeLayout(False)
        Me.gbProperty.PerformLayout()
        CType(Me.DS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
End Class
