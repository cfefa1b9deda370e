Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropSession
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropSession))
        Me.gbProperty = New Landador.Controlli.GroupBoxEx()
        Me.btnAppuntiFrom = New Landador.Controlli.ButtonEx2()
        Me.cmbSecurityPolicy = New Landador.Controlli.ComboBoxEx2()
        Me.lblSecurityPolicy = New System.Windows.Forms.Label()
        Me.cmbSecurityMode = New Landador.Controlli.ComboBoxEx2()
        Me.lblSecurityMode = New System.Windows.Forms.Label()
        Me.txtEndpointUrl = New Landador.Controlli.RegExTextBox2()
        Me.lblEndpointUrl = New System.Windows.Forms.Label()
        Me.txtName = New Landador.Controlli.RegExTextBox2()
        Me.lblName = New System.Windows.Forms.Label()
        Me.gbSession = New Landador.Controlli.GroupBoxEx()
        Me.gbAuthentication = New Landador.Controlli.GroupBoxEx()
        Me.btnCertificateFile = New Landador.Controlli.ButtonEx2()
        Me.txtCertificateFile = New System.Windows.Forms.TextBox()
        Me.txtCertificatePassword = New Landador.Controlli.RegExTextBox2()
        Me.lblCertificatePassword = New System.Windows.Forms.Label()
        Me.lblCertificateFile = New System.Windows.Forms.Label()
        Me.cmbUserTokenType = New Landador.Controlli.ComboBoxEx2()
        Me.lblUserIdentity = New System.Windows.Forms.Label()
        Me.txtPassword = New Landador.Controlli.RegExTextBox2()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtNomeUtente = New Landador.Controlli.RegExTextBox2()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.gbAltreImpostazioni = New Landador.Controlli.GroupBoxEx()
        Me.lblPublishingIntervalUdm = New System.Windows.Forms.Label()
        Me.chkCheckDomains = New System.Windows.Forms.CheckBox()
        Me.lblCheckDomains = New System.Windows.Forms.Label()
        Me.txtKeepAliveInterval = New Landador.Controlli.NumericUpDownEx()
        Me.lblKeepAliveInterval = New System.Windows.Forms.Label()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.MyImageList1 = New Landador.ImageList.MyIconImageList()
        Me.gbProperty.SuspendLayout()
        Me.gbSession.SuspendLayout()
        Me.gbAuthentication.SuspendLayout()
        Me.gbAltreImpostazioni.SuspendLayout()
        CType(Me.txtKeepAliveInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbProperty
        '
        resources.ApplyResources(Me.gbProperty, "gbProperty")
        Me.gbProperty.Controls.Add(Me.btnAppuntiFrom)
        Me.gbProperty.Controls.Add(Me.cmbSecurityPolicy)
        Me.gbProperty.Controls.Add(Me.lblSecurityPolicy)
        Me.gbProperty.Controls.Add(Me.cmbSecurityMode)
        Me.gbProperty.Controls.Add(Me.lblSecurityMode)
        Me.gbProperty.Controls.Add(Me.txtEndpointUrl)
        Me.gbProperty.Controls.Add(Me.lblEndpointUrl)
        Me.gbProperty.Name = "gbProperty"
        Me.gbProperty.TabStop = False
        '
        'btnAppuntiFrom
        '
        resources.ApplyResources(Me.btnAppuntiFrom, "btnAppuntiFrom")
        Me.btnAppuntiFrom.Name = "btnAppuntiFrom"
        '
        'cmbSecurityPolicy
        '
        resources.ApplyResources(Me.cmbSecurityPolicy, "cmbSecurityPolicy")
        Me.cmbSecurityPolicy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSecurityPolicy.FormattingEnabled = True
        Me.cmbSecurityPolicy.Name = "cmbSecurityPolicy"
        '
        'lblSecurityPolicy
        '
        resources.ApplyResources(Me.lblSecurityPolicy, "lblSecurityPolicy")
        Me.lblSecurityPolicy.Name = "lblSecurityPolicy"
        '
        'cmbSecurityMode
        '
        Me.cmbSecurityMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbSecurityMode, "cmbSecurityMode")
        Me.cmbSecurityMode.FormattingEnabled = True
        Me.cmbSecurityMode.Name = "cmbSecurityMode"
        '
        'lblSecurityMode
        '
        resources.ApplyResources(Me.lblSecurityMode, "lblSecurityMode")
        Me.lblSecurityMode.Name = "lblSecurityMode"
        '
        'txtEndpointUrl
        '
        resources.ApplyResources(Me.txtEndpointUrl, "txtEndpointUrl")
        Me.txtEndpointUrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndpointUrl.Name = "txtEndpointUrl"
        Me.txtEndpointUrl.Pattern = "^(.{1,128})$"
        '
        'lblEndpointUrl
        '
        resources.ApplyResources(Me.lblEndpointUrl, "lblEndpointUrl")
        Me.lblEndpointUrl.Name = "lblEndpointUrl"
        '
        'txtName
        '
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtName.Name = "txtName"
        Me.txtName.Pattern = "^((\w{1,32}))$"
        Me.txtName.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.Alphanumeric
        Me.txtName.RegExType = Landador.RegularExpressions.RegExp.Patterns.Alphanumeric
        '
        'lblName
        '
        resources.ApplyResources(Me.lblName, "lblName")
        Me.lblName.Name = "lblName"
        '
        'gbSession
        '
        resources.ApplyResources(Me.gbSession, "gbSession")
        Me.gbSession.Controls.Add(Me.txtName)
        Me.gbSession.Controls.Add(Me.lblName)
        Me.gbSession.Name = "gbSession"
        Me.gbSession.TabStop = False
        '
        'gbAuthentication
        '
        resources.ApplyResources(Me.gbAuthentication, "gbAuthentication")
        Me.gbAuthentication.Controls.Add(Me.btnCertificateFile)
        Me.gbAuthentication.Controls.Add(Me.txtCertificateFile)
        Me.gbAuthentication.Controls.Add(Me.txtCertificatePassword)
        Me.gbAuthentication.Controls.Add(Me.lblCertificatePassword)
        Me.gbAuthentication.Controls.Add(Me.lblCertificateFile)
        Me.gbAuthentication.Controls.Add(Me.cmbUserTokenType)
        Me.gbAuthentication.Controls.Add(Me.lblUserIdentity)
        Me.gbAuthentication.Controls.Add(Me.txtPassword)
        Me.gbAuthentication.Controls.Add(Me.lblPassword)
        Me.gbAuthentication.Controls.Add(Me.txtNomeUtente)
        Me.gbAuthentication.Controls.Add(Me.lblUserName)
        Me.gbAuthentication.Name = "gbAuthentication"
        Me.gbAuthentication.TabStop = False
        '
        'btnCertificateFile
        '
        resources.ApplyResources(Me.btnCertificateFile, "btnCertificateFile")
        Me.MyImageList1.SetImageList(Me.btnCertificateFile, CType(resources.GetObject("btnCertificateFile.ImageList"), Boolean))
        Me.btnCertificateFile.Name = "btnCertificateFile"
        '
        'txtCertificateFile
        '
        Me.txtCertificateFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtCertificateFile, "txtCertificateFile")
        Me.txtCertificateFile.Name = "txtCertificateFile"
        '
        'txtCertificatePassword
        '
        Me.txtCertificatePassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtCertificatePassword, "txtCertificatePassword")
        Me.txtCertificatePassword.Name = "txtCertificatePassword"
        Me.txtCertificatePassword.Pattern = "^(.{1,64})?$"
        Me.txtCertificatePassword.UseSystemPasswordChar = True
        Me.txtCertificatePassword.ZeroOrOne = True
        '
        'lblCertificatePassword
        '
        resources.ApplyResources(Me.lblCertificatePassword, "lblCertificatePassword")
        Me.lblCertificatePassword.Name = "lblCertificatePassword"
        '
        'lblCertificateFile
        '
        resources.ApplyResources(Me.lblCertificateFile, "lblCertificateFile")
        Me.lblCertificateFile.Name = "lblCertificateFile"
        '
        'cmbUserTokenType
        '
        Me.cmbUserTokenType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbUserTokenType, "cmbUserTokenType")
        Me.cmbUserTokenType.FormattingEnabled = True
        Me.cmbUserTokenType.Name = "cmbUserTokenType"
        '
        'lblUserIdentity
        '
        resources.ApplyResources(Me.lblUserIdentity, "lblUserIdentity")
        Me.lblUserIdentity.Name = "lblUserIdentity"
        '
        'txtPassword
        '
        Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Pattern = "^(.{1,64})?$"
        Me.txtPassword.UseSystemPasswordChar = True
        Me.txtPassword.ZeroOrOne = True
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'txtNomeUtente
        '
        Me.txtNomeUtente.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNomeUtente, "txtNomeUtente")
        Me.txtNomeUtente.Name = "txtNomeUtente"
        Me.txtNomeUtente.Pattern = "^(.{1,64})?$"
        Me.txtNomeUtente.ZeroOrOne = True
        '
        'lblUserName
        '
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.Name = "lblUserName"
        '
        'gbAltreImpostazioni
        '
        resources.ApplyResources(Me.gbAltreImpostazioni, "gbAltreImpostazioni")
        Me.gbAltreImpostazioni.Controls.Add(Me.lblPublishingIntervalUdm)
        Me.gbAltreImpostazioni.Controls.Add(Me.chkCheckDomains)
        Me.gbAltreImpostazioni.Controls.Add(Me.lblCheckDomains)
        Me.gbAltreImpostazioni.Controls.Add(Me.txtKeepAliveInterval)
        Me.gbAltreImpostazioni.Controls.Add(Me.lblKeepAliveInterval)
        Me.gbAltreImpostazioni.Name = "gbAltreImpostazioni"
        Me.gbAltreImpostazioni.TabStop = False
        '
        'lblPublishingIntervalUdm
        '
        resources.ApplyResources(Me.lblPublishingIntervalUdm, "lblPublishingIntervalUdm")
        Me.lblPublishingIntervalUdm.Name = "lblPublishingIntervalUdm"
        '
        'chkCheckDomains
        '
        resources.ApplyResources(Me.chkCheckDomains, "chkCheckDomains")
        Me.chkCheckDomains.Name = "chkCheckDomains"
        Me.chkCheckDomains.UseVisualStyleBackColor = True
        '
        'lblCheckDomains
        '
        resources.ApplyResources(Me.lblCheckDomains, "lblCheckDomains")
        Me.lblCheckDomains.Name = "lblCheckDomains"
        '
        'txtKeepAliveInterval
        '
        resources.ApplyResources(Me.txtKeepAliveInterval, "txtKeepAliveInterval")
        Me.txtKeepAliveInterval.Name = "txtKeepAliveInterval"
        '
        'lblKeepAliveInterval
        '
        resources.ApplyResources(Me.lblKeepAliveInterval, "lblKeepAliveInterval")
        Me.lblKeepAliveInterval.Name = "lblKeepAliveInterval"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'frmPropSession
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.gbAltreImpostazioni)
        Me.Controls.Add(Me.gbAuthentication)
        Me.Controls.Add(Me.gbSession)
        Me.Controls.Add(Me.gbProperty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropSession"
        Me.ShowInTaskbar = False
        Me.gbProperty.ResumeLayout(False)
        Me.gbProperty.PerformLayout()
        Me.gbSession.ResumeLayout(False)
        Me.gbSession.PerformLayout()
        Me.gbAuthentication.ResumeLayout(False)
        Me.gbAuthentication.PerformLayout()
        Me.gbAltreImpostazioni.ResumeLayout(False)
        Me.gbAltreImpostazioni.PerformLayout()
        CType(Me.txtKeepAliveInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbProperty As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblEndpointUrl As System.Windows.Forms.Label
    Friend WithEvents txtName As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtEndpointUrl As Landador.Controlli.RegExTextBox2
    Friend WithEvents gbSession As Landador.Controlli.GroupBoxEx
    Friend WithEvents gbAuthentication As Landador.Controlli.GroupBoxEx
    Friend WithEvents txtNomeUtente As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txtPassword As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents gbAltreImpostazioni As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblKeepAliveInterval As System.Windows.Forms.Label
    Friend WithEvents txtKeepAliveInterval As Landador.Controlli.NumericUpDownEx
    Friend WithEvents chkCheckDomains As System.Windows.Forms.CheckBox
    Friend WithEvents lblCheckDomains As System.Windows.Forms.Label
    Friend WithEvents lblSecurityMode As System.Windows.Forms.Label
    Friend WithEvents cmbSecurityMode As Landador.Controlli.ComboBoxEx2
    Friend WithEvents cmbSecurityPolicy As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblSecurityPolicy As System.Windows.Forms.Label
    Friend WithEvents cmbUserTokenType As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblUserIdentity As System.Windows.Forms.Label
    Friend WithEvents txtCertificatePassword As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblCertificatePassword As System.Windows.Forms.Label
    Friend WithEvents lblCertificateFile As System.Windows.Forms.Label
    Friend WithEvents txtCertificateFile As System.Windows.Forms.TextBox
    Friend WithEvents btnCertificateFile As Landador.Controlli.ButtonEx2
    Friend WithEvents MyImageList1 As Landador.ImageList.MyIconImageList
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents lblPublishingIntervalUdm As System.Windows.Forms.Label
    Friend WithEvents btnAppuntiFrom As Landador.Controlli.ButtonEx2
End Class
End Namespace
