Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigClient
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents lblOperationTimeout As System.Windows.Forms.Label
    Friend WithEvents txtOperationTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblChannelLifetime As System.Windows.Forms.Label
    Friend WithEvents txtChannelLifetime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxBufferSize As System.Windows.Forms.Label
    Friend WithEvents txtMaxBufferSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxMessageSize As System.Windows.Forms.Label
    Friend WithEvents txtMaxMessageSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxStringLength As System.Windows.Forms.Label
    Friend WithEvents txtMaxStringLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxByteStringLength As System.Windows.Forms.Label
    Friend WithEvents txtMaxByteStringLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxArrayLength As System.Windows.Forms.Label
    Friend WithEvents txtMaxArrayLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblSecurityTokenLifetime As System.Windows.Forms.Label
    Friend WithEvents txtSecurityTokenLifetime As System.Windows.Forms.NumericUpDown
    Friend WithEvents tc As Landador.Controlli.TabControlEx
    Friend WithEvents tpOptionsTransport As System.Windows.Forms.TabPage
    Friend WithEvents tpOptions As System.Windows.Forms.TabPage
    Friend WithEvents TT As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigClient))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMaxStringLength = New System.Windows.Forms.Label()
        Me.txtMaxStringLength = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxByteStringLength = New System.Windows.Forms.Label()
        Me.txtMaxByteStringLength = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxArrayLength = New System.Windows.Forms.Label()
        Me.txtMaxArrayLength = New System.Windows.Forms.NumericUpDown()
        Me.lblSecurityTokenLifetime = New System.Windows.Forms.Label()
        Me.txtSecurityTokenLifetime = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxMessageSize = New System.Windows.Forms.Label()
        Me.txtMaxMessageSize = New System.Windows.Forms.NumericUpDown()
        Me.lblMaxBufferSize = New System.Windows.Forms.Label()
        Me.txtMaxBufferSize = New System.Windows.Forms.NumericUpDown()
        Me.lblChannelLifetime = New System.Windows.Forms.Label()
        Me.txtChannelLifetime = New System.Windows.Forms.NumericUpDown()
        Me.lblOperationTimeout = New System.Windows.Forms.Label()
        Me.txtOperationTimeout = New System.Windows.Forms.NumericUpDown()
        Me.tc = New Landador.Controlli.TabControlEx()
        Me.tpOptions = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkSuppressNonceValidationErrors = New System.Windows.Forms.CheckBox()
        Me.lblSuppressNonceValidationErrors = New System.Windows.Forms.Label()
        Me.lblMinimumCertificateKeySize = New System.Windows.Forms.Label()
        Me.txtMinimumCertificateKeySize = New System.Windows.Forms.NumericUpDown()
        Me.chkRejectSHA1SignedCertificates = New System.Windows.Forms.CheckBox()
        Me.lblRejectSHA1SignedCertificates = New System.Windows.Forms.Label()
        Me.lblMinSubscriptionLifetime = New System.Windows.Forms.Label()
        Me.txtMinSubscriptionLifetime = New System.Windows.Forms.NumericUpDown()
        Me.lblDefaultSessionTimeout = New System.Windows.Forms.Label()
        Me.txtDefaultSessionTimeout = New System.Windows.Forms.NumericUpDown()
        Me.chkAutoAcceptUntrustedCertificates = New System.Windows.Forms.CheckBox()
        Me.lblAutoAcceptUntrustedCertificates = New System.Windows.Forms.Label()
        Me.tpOptionsTransport = New System.Windows.Forms.TabPage()
        Me.tpTraceMask = New System.Windows.Forms.TabPage()
        Me.chkDeleteOnLoad = New System.Windows.Forms.CheckBox()
        Me.btnDeselectAll = New Landador.Controlli.ButtonEx2()
        Me.btnSelectAll = New Landador.Controlli.ButtonEx2()
        Me.chkSecurity = New System.Windows.Forms.CheckBox()
        Me.chkExternalSystem = New System.Windows.Forms.CheckBox()
        Me.chkStartStop = New System.Windows.Forms.CheckBox()
        Me.chkOperationDetail = New System.Windows.Forms.CheckBox()
        Me.chkOperation = New System.Windows.Forms.CheckBox()
        Me.chkServiceDetail = New System.Windows.Forms.CheckBox()
        Me.chkService = New System.Windows.Forms.CheckBox()
        Me.chkStackTrace = New System.Windows.Forms.CheckBox()
        Me.chkInformation = New System.Windows.Forms.CheckBox()
        Me.chkErrors = New System.Windows.Forms.CheckBox()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.MyIconImageList1 = New Landador.ImageList.MyIconImageList()
        Me.cmbDateTimeFormatIndex = New Landador.Controlli.ComboBoxEx2()
        Me.lblDateTimeFormatIndex = New System.Windows.Forms.Label()
        CType(Me.txtMaxStringLength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxByteStringLength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxArrayLength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSecurityTokenLifetime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxMessageSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxBufferSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtChannelLifetime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOperationTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tc.SuspendLayout()
        Me.tpOptions.SuspendLayout()
        CType(Me.txtMinimumCertificateKeySize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinSubscriptionLifetime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDefaultSessionTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpOptionsTransport.SuspendLayout()
        Me.tpTraceMask.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMaxStringLength
        '
        resources.ApplyResources(Me.lblMaxStringLength, "lblMaxStringLength")
        Me.lblMaxStringLength.Name = "lblMaxStringLength"
        '
        'txtMaxStringLength
        '
        resources.ApplyResources(Me.txtMaxStringLength, "txtMaxStringLength")
        Me.txtMaxStringLength.Name = "txtMaxStringLength"
        '
        'lblMaxByteStringLength
        '
        resources.ApplyResources(Me.lblMaxByteStringLength, "lblMaxByteStringLength")
        Me.lblMaxByteStringLength.Name = "lblMaxByteStringLength"
        '
        'txtMaxByteStringLength
        '
        resources.ApplyResources(Me.txtMaxByteStringLength, "txtMaxByteStringLength")
        Me.txtMaxByteStringLength.Name = "txtMaxByteStringLength"
        '
        'lblMaxArrayLength
        '
        resources.ApplyResources(Me.lblMaxArrayLength, "lblMaxArrayLength")
        Me.lblMaxArrayLength.Name = "lblMaxArrayLength"
        '
        'txtMaxArrayLength
        '
        resources.ApplyResources(Me.txtMaxArrayLength, "txtMaxArrayLength")
        Me.txtMaxArrayLength.Name = "txtMaxArrayLength"
        '
        'lblSecurityTokenLifetime
        '
        resources.ApplyResources(Me.lblSecurityTokenLifetime, "lblSecurityTokenLifetime")
        Me.lblSecurityTokenLifetime.Name = "lblSecurityTokenLifetime"
        '
        'txtSecurityTokenLifetime
        '
        resources.ApplyResources(Me.txtSecurityTokenLifetime, "txtSecurityTokenLifetime")
        Me.txtSecurityTokenLifetime.Name = "txtSecurityTokenLifetime"
        '
        'lblMaxMessageSize
        '
        resources.ApplyResources(Me.lblMaxMessageSize, "lblMaxMessageSize")
        Me.lblMaxMessageSize.Name = "lblMaxMessageSize"
        '
        'txtMaxMessageSize
        '
        resources.ApplyResources(Me.txtMaxMessageSize, "txtMaxMessageSize")
        Me.txtMaxMessageSize.Name = "txtMaxMessageSize"
        '
        'lblMaxBufferSize
        '
        resources.ApplyResources(Me.lblMaxBufferSize, "lblMaxBufferSize")
        Me.lblMaxBufferSize.Name = "lblMaxBufferSize"
        '
        'txtMaxBufferSize
        '
        resources.ApplyResources(Me.txtMaxBufferSize, "txtMaxBufferSize")
        Me.txtMaxBufferSize.Name = "txtMaxBufferSize"
        '
        'lblChannelLifetime
        '
        resources.ApplyResources(Me.lblChannelLifetime, "lblChannelLifetime")
        Me.lblChannelLifetime.Name = "lblChannelLifetime"
        '
        'txtChannelLifetime
        '
        resources.ApplyResources(Me.txtChannelLifetime, "txtChannelLifetime")
        Me.txtChannelLifetime.Name = "txtChannelLifetime"
        '
        'lblOperationTimeout
        '
        resources.ApplyResources(Me.lblOperationTimeout, "lblOperationTimeout")
        Me.lblOperationTimeout.Name = "lblOperationTimeout"
        '
        'txtOperationTimeout
        '
        resources.ApplyResources(Me.txtOperationTimeout, "txtOperationTimeout")
        Me.txtOperationTimeout.Name = "txtOperationTimeout"
        '
        'tc
        '
        resources.ApplyResources(Me.tc, "tc")
        Me.tc.Bevel = True
        Me.tc.Controls.Add(Me.tpOptions)
        Me.tc.Controls.Add(Me.tpOptionsTransport)
        Me.tc.Controls.Add(Me.tpTraceMask)
        Me.MyIconImageList1.SetImageList(Me.tc, CType(resources.GetObject("tc.ImageList"), Boolean))
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tc.TabColorDarker = True
        Me.tc.UseBackColorBehindTabs = True
        '
        'tpOptions
        '
        Me.tpOptions.Controls.Add(Me.cmbDateTimeFormatIndex)
        Me.tpOptions.Controls.Add(Me.lblDateTimeFormatIndex)
        Me.tpOptions.Controls.Add(Me.Label1)
        Me.tpOptions.Controls.Add(Me.chkSuppressNonceValidationErrors)
        Me.tpOptions.Controls.Add(Me.lblSuppressNonceValidationErrors)
        Me.tpOptions.Controls.Add(Me.lblMinimumCertificateKeySize)
        Me.tpOptions.Controls.Add(Me.txtMinimumCertificateKeySize)
        Me.tpOptions.Controls.Add(Me.chkRejectSHA1SignedCertificates)
        Me.tpOptions.Controls.Add(Me.lblRejectSHA1SignedCertificates)
        Me.tpOptions.Controls.Add(Me.lblMinSubscriptionLifetime)
        Me.tpOptions.Controls.Add(Me.txtMinSubscriptionLifetime)
        Me.tpOptions.Controls.Add(Me.lblDefaultSessionTimeout)
        Me.tpOptions.Controls.Add(Me.txtDefaultSessionTimeout)
        Me.tpOptions.Controls.Add(Me.chkAutoAcceptUntrustedCertificates)
        Me.tpOptions.Controls.Add(Me.lblAutoAcceptUntrustedCertificates)
        resources.ApplyResources(Me.tpOptions, "tpOptions")
        Me.tpOptions.Name = "tpOptions"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Yellow
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Name = "Label1"
        '
        'chkSuppressNonceValidationErrors
        '
        resources.ApplyResources(Me.chkSuppressNonceValidationErrors, "chkSuppressNonceValidationErrors")
        Me.chkSuppressNonceValidationErrors.Name = "chkSuppressNonceValidationErrors"
        Me.chkSuppressNonceValidationErrors.UseVisualStyleBackColor = True
        '
        'lblSuppressNonceValidationErrors
        '
        resources.ApplyResources(Me.lblSuppressNonceValidationErrors, "lblSuppressNonceValidationErrors")
        Me.lblSuppressNonceValidationErrors.Name = "lblSuppressNonceValidationErrors"
        '
        'lblMinimumCertificateKeySize
        '
        resources.ApplyResources(Me.lblMinimumCertificateKeySize, "lblMinimumCertificateKeySize")
        Me.lblMinimumCertificateKeySize.Name = "lblMinimumCertificateKeySize"
        '
        'txtMinimumCertificateKeySize
        '
        resources.ApplyResources(Me.txtMinimumCertificateKeySize, "txtMinimumCertificateKeySize")
        Me.txtMinimumCertificateKeySize.Name = "txtMinimumCertificateKeySize"
        '
        'chkRejectSHA1SignedCertificates
        '
        resources.ApplyResources(Me.chkRejectSHA1SignedCertificates, "chkRejectSHA1SignedCertificates")
        Me.chkRejectSHA1SignedCertificates.Name = "chkRejectSHA1SignedCertificates"
        Me.chkRejectSHA1SignedCertificates.UseVisualStyleBackColor = True
        '
        'lblRejectSHA1SignedCertificates
        '
        resources.ApplyResources(Me.lblRejectSHA1SignedCertificates, "lblRejectSHA1SignedCertificates")
        Me.lblRejectSHA1SignedCertificates.Name = "lblRejectSHA1SignedCertificates"
        '
        'lblMinSubscriptionLifetime
        '
        resources.ApplyResources(Me.lblMinSubscriptionLifetime, "lblMinSubscriptionLifetime")
        Me.lblMinSubscriptionLifetime.Name = "lblMinSubscriptionLifetime"
        '
        'txtMinSubscriptionLifetime
        '
        resources.ApplyResources(Me.txtMinSubscriptionLifetime, "txtMinSubscriptionLifetime")
        Me.txtMinSubscriptionLifetime.Name = "txtMinSubscriptionLifetime"
        '
        'lblDefaultSessionTimeout
        '
        resources.ApplyResources(Me.lblDefaultSessionTimeout, "lblDefaultSessionTimeout")
        Me.lblDefaultSessionTimeout.Name = "lblDefaultSessionTimeout"
        '
        'txtDefaultSessionTimeout
        '
        resources.ApplyResources(Me.txtDefaultSessionTimeout, "txtDefaultSessionTimeout")
        Me.txtDefaultSessionTimeout.Name = "txtDefaultSessionTimeout"
        '
        'chkAutoAcceptUntrustedCertificates
        '
        resources.ApplyResources(Me.chkAutoAcceptUntrustedCertificates, "chkAutoAcceptUntrustedCertificates")
        Me.chkAutoAcceptUntrustedCertificates.Name = "chkAutoAcceptUntrustedCertificates"
        Me.chkAutoAcceptUntrustedCertificates.UseVisualStyleBackColor = True
        '
        'lblAutoAcceptUntrustedCertificates
        '
        resources.ApplyResources(Me.lblAutoAcceptUntrustedCertificates, "lblAutoAcceptUntrustedCertificates")
        Me.lblAutoAcceptUntrustedCertificates.Name = "lblAutoAcceptUntrustedCertificates"
        '
        'tpOptionsTransport
        '
        Me.tpOptionsTransport.Controls.Add(Me.lblMaxStringLength)
        Me.tpOptionsTransport.Controls.Add(Me.txtMaxStringLength)
        Me.tpOptionsTransport.Controls.Add(Me.lblOperationTimeout)
        Me.tpOptionsTransport.Controls.Add(Me.lblMaxByteStringLength)
        Me.tpOptionsTransport.Controls.Add(Me.txtOperationTimeout)
        Me.tpOptionsTransport.Controls.Add(Me.txtMaxByteStringLength)
        Me.tpOptionsTransport.Controls.Add(Me.txtChannelLifetime)
        Me.tpOptionsTransport.Controls.Add(Me.lblMaxArrayLength)
        Me.tpOptionsTransport.Controls.Add(Me.lblChannelLifetime)
        Me.tpOptionsTransport.Controls.Add(Me.txtMaxArrayLength)
        Me.tpOptionsTransport.Controls.Add(Me.txtMaxBufferSize)
        Me.tpOptionsTransport.Controls.Add(Me.lblSecurityTokenLifetime)
        Me.tpOptionsTransport.Controls.Add(Me.lblMaxBufferSize)
        Me.tpOptionsTransport.Controls.Add(Me.txtSecurityTokenLifetime)
        Me.tpOptionsTransport.Controls.Add(Me.txtMaxMessageSize)
        Me.tpOptionsTransport.Controls.Add(Me.lblMaxMessageSize)
        resources.ApplyResources(Me.tpOptionsTransport, "tpOptionsTransport")
        Me.tpOptionsTransport.Name = "tpOptionsTransport"
        '
        'tpTraceMask
        '
        Me.tpTraceMask.Controls.Add(Me.chkDeleteOnLoad)
        Me.tpTraceMask.Controls.Add(Me.btnDeselectAll)
        Me.tpTraceMask.Controls.Add(Me.btnSelectAll)
        Me.tpTraceMask.Controls.Add(Me.chkSecurity)
        Me.tpTraceMask.Controls.Add(Me.chkExternalSystem)
        Me.tpTraceMask.Controls.Add(Me.chkStartStop)
        Me.tpTraceMask.Controls.Add(Me.chkOperationDetail)
        Me.tpTraceMask.Controls.Add(Me.chkOperation)
        Me.tpTraceMask.Controls.Add(Me.chkServiceDetail)
        Me.tpTraceMask.Controls.Add(Me.chkService)
        Me.tpTraceMask.Controls.Add(Me.chkStackTrace)
        Me.tpTraceMask.Controls.Add(Me.chkInformation)
        Me.tpTraceMask.Controls.Add(Me.chkErrors)
        resources.ApplyResources(Me.tpTraceMask, "tpTraceMask")
        Me.tpTraceMask.Name = "tpTraceMask"
        '
        'chkDeleteOnLoad
        '
        resources.ApplyResources(Me.chkDeleteOnLoad, "chkDeleteOnLoad")
        Me.chkDeleteOnLoad.Name = "chkDeleteOnLoad"
        Me.chkDeleteOnLoad.UseVisualStyleBackColor = True
        '
        'btnDeselectAll
        '
        resources.ApplyResources(Me.btnDeselectAll, "btnDeselectAll")
        Me.btnDeselectAll.Name = "btnDeselectAll"
        Me.btnDeselectAll.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        resources.ApplyResources(Me.btnSelectAll, "btnSelectAll")
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'chkSecurity
        '
        resources.ApplyResources(Me.chkSecurity, "chkSecurity")
        Me.chkSecurity.Name = "chkSecurity"
        Me.chkSecurity.UseVisualStyleBackColor = True
        '
        'chkExternalSystem
        '
        resources.ApplyResources(Me.chkExternalSystem, "chkExternalSystem")
        Me.chkExternalSystem.Name = "chkExternalSystem"
        Me.chkExternalSystem.UseVisualStyleBackColor = True
        '
        'chkStartStop
        '
        resources.ApplyResources(Me.chkStartStop, "chkStartStop")
        Me.chkStartStop.Name = "chkStartStop"
        Me.chkStartStop.UseVisualStyleBackColor = True
        '
        'chkOperationDetail
        '
        resources.ApplyResources(Me.chkOperationDetail, "chkOperationDetail")
        Me.chkOperationDetail.Name = "chkOperationDetail"
        Me.chkOperationDetail.UseVisualStyleBackColor = True
        '
        'chkOperation
        '
        resources.ApplyResources(Me.chkOperation, "chkOperation")
        Me.chkOperation.Name = "chkOperation"
        Me.chkOperation.UseVisualStyleBackColor = True
        '
        'chkServiceDetail
        '
        resources.ApplyResources(Me.chkServiceDetail, "chkServiceDetail")
        Me.chkServiceDetail.Name = "chkServiceDetail"
        Me.chkServiceDetail.UseVisualStyleBackColor = True
        '
        'chkService
        '
        resources.ApplyResources(Me.chkService, "chkService")
        Me.chkService.Name = "chkService"
        Me.chkService.UseVisualStyleBackColor = True
        '
        'chkStackTrace
        '
        resources.ApplyResources(Me.chkStackTrace, "chkStackTrace")
        Me.chkStackTrace.Name = "chkStackTrace"
        Me.chkStackTrace.UseVisualStyleBackColor = True
        '
        'chkInformation
        '
        resources.ApplyResources(Me.chkInformation, "chkInformation")
        Me.chkInformation.Name = "chkInformation"
        Me.chkInformation.UseVisualStyleBackColor = True
        '
        'chkErrors
        '
        resources.ApplyResources(Me.chkErrors, "chkErrors")
        Me.chkErrors.Name = "chkErrors"
        Me.chkErrors.UseVisualStyleBackColor = True
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'cmbDateTimeFormatIndex
        '
        Me.cmbDateTimeFormatIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDateTimeFormatIndex, "cmbDateTimeFormatIndex")
        Me.cmbDateTimeFormatIndex.FormattingEnabled = True
        Me.cmbDateTimeFormatIndex.Name = "cmbDateTimeFormatIndex"
        '
        'lblDateTimeFormatIndex
        '
        resources.ApplyResources(Me.lblDateTimeFormatIndex, "lblDateTimeFormatIndex")
        Me.lblDateTimeFormatIndex.Name = "lblDateTimeFormatIndex"
        '
        'frmConfigClient
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.tc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigClient"
        Me.ShowInTaskbar = False
        Me.Tag = "ConfigClient.htm"
        CType(Me.txtMaxStringLength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxByteStringLength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxArrayLength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSecurityTokenLifetime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxMessageSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxBufferSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtChannelLifetime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOperationTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tc.ResumeLayout(False)
        Me.tpOptions.ResumeLayout(False)
        Me.tpOptions.PerformLayout()
        CType(Me.txtMinimumCertificateKeySize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinSubscriptionLifetime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDefaultSessionTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpOptionsTransport.ResumeLayout(False)
        Me.tpTraceMask.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkAutoAcceptUntrustedCertificates As System.Windows.Forms.CheckBox
    Friend WithEvents lblAutoAcceptUntrustedCertificates As System.Windows.Forms.Label
    Friend WithEvents lblDefaultSessionTimeout As System.Windows.Forms.Label
    Friend WithEvents txtDefaultSessionTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMinSubscriptionLifetime As System.Windows.Forms.Label
    Friend WithEvents txtMinSubscriptionLifetime As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkRejectSHA1SignedCertificates As System.Windows.Forms.CheckBox
    Friend WithEvents lblRejectSHA1SignedCertificates As System.Windows.Forms.Label
    Friend WithEvents lblMinimumCertificateKeySize As System.Windows.Forms.Label
    Friend WithEvents txtMinimumCertificateKeySize As System.Windows.Forms.NumericUpDown
    Friend WithEvents tpTraceMask As System.Windows.Forms.TabPage
    Friend WithEvents chkDeleteOnLoad As System.Windows.Forms.CheckBox
    Friend WithEvents btnDeselectAll As Landador.Controlli.ButtonEx2
    Friend WithEvents btnSelectAll As Landador.Controlli.ButtonEx2
    Friend WithEvents chkSecurity As System.Windows.Forms.CheckBox
    Friend WithEvents chkExternalSystem As System.Windows.Forms.CheckBox
    Friend WithEvents chkStartStop As System.Windows.Forms.CheckBox
    Friend WithEvents chkOperationDetail As System.Windows.Forms.CheckBox
    Friend WithEvents chkOperation As System.Windows.Forms.CheckBox
    Friend WithEvents chkServiceDetail As System.Windows.Forms.CheckBox
    Friend WithEvents chkService As System.Windows.Forms.CheckBox
    Friend WithEvents chkStackTrace As System.Windows.Forms.CheckBox
    Friend WithEvents chkInformation As System.Windows.Forms.CheckBox
    Friend WithEvents chkErrors As System.Windows.Forms.CheckBox
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents MyIconImageList1 As Landador.ImageList.MyIconImageList
    Friend WithEvents chkSuppressNonceValidationErrors As System.Windows.Forms.CheckBox
    Friend WithEvents lblSuppressNonceValidationErrors As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbDateTimeFormatIndex As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblDateTimeFormatIndex As Label
End Class
End Namespace
