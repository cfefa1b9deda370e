' Windows form that edits the OPC UA client settings held by a ClientInstance. On Load it sets
' numeric limits and fills the date format combo. It then copies the configuration into the
' controls with toForm, attaches change handlers and clears the dirty flag. Any control change
' goes through modifica, which shows validation errors and marks the form dirty. fromForm writes
' the controls back into the same ClientConfig, rebuilds the trace mask from the checkboxes and
' flags the ClientInstance as modified. OK saves only when dirty and then closes, while Apply
' saves every time.
Imports Opc.Ua
Imports Opc.ua.client
Imports Landador.Utility
Imports Landador.OPCUA

Namespace Finestre
Friend Class frmConfigClient

  ''' <summary>
  ''' Dirty flag. modifica sets it to True, and modificato(False) clears it after loading or saving;
  ''' OK checks it to decide whether to save.
  ''' </summary>
  Private mIsModificato As Boolean
  Private mPorteFirewall As New List(Of Integer)
  ''' <summary>
  ''' Shows each RegExTextBox2 control's validation message next to that control; modifica sets or
  ''' clears it.
  ''' </summary>
  Private mEP As New ErrorProvider
  Private mErrorColor As Color = Color.LightSalmon
  ''' <summary>
  ''' Taken from ci.Setting at construction. fromForm writes every edited value into this object.
  ''' </summary>
  Private mClientConfig As OPCUA.ClientConfig
  Private mClientInstance As OPCUA.ClientInstance

  ''' <summary>
  ''' ci must not be Nothing, since its Setting is read here and its Icon is read on Load.
  ''' </summary>
  Sub New(ci As OPCUA.ClientInstance)

    InitializeComponent()
    mClientInstance = ci
    mClientConfig = ci.Setting.ClientConfig

  End Sub

  ''' <summary>
  ''' Saves only if something changed since the last load or save, then closes in every case.
  ''' </summary>
  Private Sub NavigationBar_ButtonOkClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonOkClick

    If mIsModificato Then
      fromForm()
    End If
    Me.Close()

  End Sub

  ''' <summary>
  ''' Writes the controls back whether or not anything changed.
  ''' </summary>
  Private Sub NavigationBar_ButtonApplyClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonApplyClick

    fromForm()

  End Sub

  ''' <summary>
  ''' Must run before toForm so the config values land inside the ranges. Maximum is Int32.MaxValue
  ''' because fromForm converts with Decimal.ToInt32, which would overflow above it. The three
  ''' timing fields step by 1000 per arrow click; the others step by 1.
  ''' </summary>
  Private Sub setLimits()
    With txtOperationTimeout
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1000
    End With
    With txtChannelLifetime
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1000
    End With
    With txtSecurityTokenLifetime
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1000
    End With

    With txtMaxBufferSize
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With
    With txtMaxMessageSize
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With
    With txtMaxStringLength
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With
    With txtMaxArrayLength
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With
    With txtMaxByteStringLength
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With
    With txtDefaultSessionTimeout
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With
    With txtMinSubscriptionLifetime
      .Minimum = 10
      .Maximum = Int32.MaxValue
      .Increment = 1
    End With

    ' The range 0 to 65535 matches Decimal.ToUInt16 in fromForm. Arrows step by 1024, e.g. 1024
    ' then 2048.
    With txtMinimumCertificateKeySize
      .Minimum = 0
      .Maximum = UInt16.MaxValue
      .Increment = 1024
    End With

  End Sub

  ''' <summary>
  ''' Copies the owner's background only when the owner doesn't use the default Control color.
  ''' Me.Owner is dereferenced, so the form must be shown with an owner.
  ''' </summary>
  Private Sub rendering()
    If Me.Owner.BackColor <> SystemColors.Control Then
      Me.BackColor = Me.Owner.BackColor
    End If
  End Sub

  ''' <summary>
  ''' Order matters: the combo is filled before toForm assigns SelectedIndex, limits are set before
  ''' values, and the dirty state is reset last so the loading itself doesn't leave the form marked
  ''' changed.
  ''' </summary>
  Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load

    Me.Icon = mClientInstance.Icon
    rendering()
    Landador.Utils.ControlUtils.SetDataSourceCombo(cmbDateTimeFormatIndex, UtilityConfig.Config.DateTimeFormats)

    setLimits()
    toForm()

    addHandlers()
    modificato(False)

  End Sub

  Private Sub toForm()

    ' Transport quotas are outside the Try, so an exception here aborts toForm and escapes Load.
    With mClientConfig.TransportQuotas
      txtOperationTimeout.Value = .OperationTimeout
      txtChannelLifetime.Value = .ChannelLifetime
      txtSecurityTokenLifetime.Value = .SecurityTokenLifetime
      txtMaxBufferSize.Value = .MaxBufferSize
      txtMaxMessageSize.Value = .MaxMessageSize
      txtMaxStringLength.Value = .MaxStringLength
      txtMaxArrayLength.Value = .MaxArrayLength
      txtMaxByteStringLength.Value = .MaxByteStringLength

    End With

    Try

      ' Each trace checkbox is checked when its bit is set in TraceMasks. For example, a mask of
      ' Error Or Service checks only chkErrors and chkService.
      With mClientConfig
        'tracemask

        chkErrors.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.Error) > 0
        chkInformation.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.Information) > 0
        chkStackTrace.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.StackTrace) > 0
        chkService.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.Service) > 0
        chkServiceDetail.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.ServiceDetail) > 0
        chkOperation.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.Operation) > 0
        chkOperationDetail.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.OperationDetail) > 0
        chkStartStop.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.StartStop) > 0
        chkExternalSystem.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.ExternalSystem) > 0
        chkSecurity.Checked = (.TraceMasks And Opc.Ua.Utils.TraceMasks.Security) > 0

        chkDeleteOnLoad.Checked = .DeleteTraceOnLoad

        chkAutoAcceptUntrustedCertificates.Checked = .AutoAcceptUntrustedCertificates
        chkRejectSHA1SignedCertificates.Checked = .RejectSHA1SignedCertificates
        chkSuppressNonceValidationErrors.Checked = .SuppressNonceValidationErrors

        txtMinimumCertificateKeySize.Value = .MinimumCertificateKeySize
        ' The stored index must lie within the formats loaded in frm_Load; -1 leaves nothing
        ' selected.
        cmbDateTimeFormatIndex.SelectedIndex = .DateTimeFormat.Index

        With .ClientConfiguration
          txtDefaultSessionTimeout.Value = .DefaultSessionTimeout
          txtMinSubscriptionLifetime.Value = .MinSubscriptionLifetime
        End With

      End With


    Catch ex As Exception

      ' On any failure the message box shows the exception, and the controls after the failing
      ' line keep their defaults.
      MsgBox(ex.ToString)

    End Try

    addHandlers()
    ' Resets the dirty state, because the assignments above can already have raised modifica.
    modificato(False)

  End Sub

  ''' <summary>
  ''' Also called directly by Apply. The conversions cannot overflow, since setLimits capped each
  ''' control at its target type's maximum.
  ''' </summary>
  Private Sub fromForm()

    With mClientConfig.TransportQuotas
      .OperationTimeout = Decimal.ToInt32(txtOperationTimeout.Value)
      .ChannelLifetime = Decimal.ToInt32(txtChannelLifetime.Value)
      .SecurityTokenLifetime = Decimal.ToInt32(txtSecurityTokenLifetime.Value)
      .MaxBufferSize = Decimal.ToInt32(txtMaxBufferSize.Value)
      .MaxMessageSize = Decimal.ToInt32(txtMaxMessageSize.Value)
      .MaxStringLength = Decimal.ToInt32(txtMaxStringLength.Value)
      .MaxArrayLength = Decimal.ToInt32(txtMaxArrayLength.Value)
      .MaxByteStringLength = Decimal.ToInt32(txtMaxByteStringLength.Value)

    End With

    With mClientConfig

      .AutoAcceptUntrustedCertificates = chkAutoAcceptUntrustedCertificates.Checked
      .RejectSHA1SignedCertificates = chkRejectSHA1SignedCertificates.Checked
      .SuppressNonceValidationErrors = chkSuppressNonceValidationErrors.Checked

      .MinimumCertificateKeySize = Decimal.ToUInt16(txtMinimumCertificateKeySize.Value)
      ' Stores the combo position as the format index; this is -1 when nothing is selected.
      .DateTimeFormat.Index = cmbDateTimeFormatIndex.SelectedIndex

      With .ClientConfiguration
        .DefaultSessionTimeout = Decimal.ToInt32(txtDefaultSessionTimeout.Value)
        .MinSubscriptionLifetime = Decimal.ToInt32(txtMinSubscriptionLifetime.Value)
      End With

      'tracemask
      .TraceMasks = 0
      ' The mask is first reset to 0 and then OR-ed for each checked box, so unchecked boxes clear
      ' their bits. For example, checking Errors and Security yields Error Or Security. Bits
      ' without a checkbox are dropped.
      If chkErrors.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.Error
      If chkInformation.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.Information
      If chkStackTrace.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.StackTrace
      If chkService.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.Service
      If chkServiceDetail.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.ServiceDetail
      If chkOperation.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.Operation
      If chkOperationDetail.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.OperationDetail
      If chkStartStop.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.StartStop
      If chkExternalSystem.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.ExternalSystem
      If chkSecurity.Checked Then .TraceMasks = .TraceMasks Or Opc.Ua.Utils.TraceMasks.Security
      .DeleteTraceOnLoad = chkDeleteOnLoad.Checked

    End With


    ' Clears the form's dirty state, which disables Apply, and marks the instance as modified.
    modificato(False)
    mClientInstance.Modificato = True

  End Sub

  Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles NavigationBar.ButtonHelpClick

  End Sub

  '***************************************************************************
  '       gestione modifiche MODULO
  '***************************************************************************
  Private Sub addHandlers()

    'transport
    AddHandler txtChannelLifetime.TextChanged, AddressOf modifica
    ' Every editable control routes its change event to modifica: text boxes through TextChanged,
    ' checkboxes through CheckedChanged, and the combo through SelectedIndexChanged.
    AddHandler txtMaxArrayLength.TextChanged, AddressOf modifica
    AddHandler txtMaxBufferSize.TextChanged, AddressOf modifica
    AddHandler txtMaxByteStringLength.TextChanged, AddressOf modifica
    AddHandler txtMaxMessageSize.TextChanged, AddressOf modifica
    AddHandler txtMaxStringLength.TextChanged, AddressOf modifica
    AddHandler txtOperationTimeout.TextChanged, AddressOf modifica
    AddHandler txtSecurityTokenLifetime.TextChanged, AddressOf modifica

    'optionscertificate
    AddHandler chkAutoAcceptUntrustedCertificates.CheckedChanged, AddressOf modifica
    AddHandler chkRejectSHA1SignedCertificates.CheckedChanged, AddressOf modifica
    AddHandler chkSuppressNonceValidationErrors.CheckedChanged, AddressOf modifica

    AddHandler txtDefaultSessionTimeout.TextChanged, AddressOf modifica
    AddHandler txtMinSubscriptionLifetime.TextChanged, AddressOf modifica

    AddHandler txtMinimumCertificateKeySize.TextChanged, AddressOf modifica

    AddHandler cmbDateTimeFormatIndex.SelectedIndexChanged, AddressOf modifica

    'tracemask
    AddHandler chkErrors.CheckedChanged, AddressOf modifica
    AddHandler chkInformation.CheckedChanged, AddressOf modifica
    AddHandler chkStackTrace.CheckedChanged, AddressOf modifica
    AddHandler chkService.CheckedChanged, AddressOf modifica
    AddHandler chkServiceDetail.CheckedChanged, AddressOf modifica
    AddHandler chkOperation.CheckedChanged, AddressOf modifica
    AddHandler chkOperationDetail.CheckedChanged, AddressOf modifica
    AddHandler chkStartStop.CheckedChanged, AddressOf modifica
    AddHandler chkExternalSystem.CheckedChanged, AddressOf modifica
    AddHandler chkSecurity.CheckedChanged, AddressOf modifica
    AddHandler chkDeleteOnLoad.CheckedChanged, AddressOf modifica

  End Sub

  ''' <summary>
  ''' Only RegExTextBox2 senders get an error shown or cleared. Every sender marks the form dirty,
  ''' valid or not, so Apply is enabled even while a field shows an error.
  ''' </summary>
  Private Sub modifica(ByVal sender As Object, ByVal e As EventArgs)

    Dim r As Controlli.RegExTextBox2
    If TypeOf (sender) Is Controlli.RegExTextBox2 Then
      r = sender
      If r.IsValid Then
        mEP.SetError(r, String.Empty)
      Else
        mEP.SetError(r, r.GetErrorMessage)
      End If
    End If
    modificato(True)

  End Sub

  ''' <summary>
  ''' OK stays enabled at all times because Val2 is always True, while Apply follows val. For
  ''' example, modificato(False) leaves OK enabled and Apply disabled.
  ''' </summary>
  Private Sub modificato(ByVal val As Boolean)

    mIsModificato = val
    Dim Val2 As Boolean = True
    NavigationBar.btnOK.Enabled = Val2
    NavigationBar.btnApply.Enabled = If(Not Val2, False, val)

  End Sub

  Private Sub btnSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelectAll.Click
    selectDeselectAll(True)
  End Sub

  Private Sub btnDeselectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeselectAll.Click
    selectDeselectAll(False)
  End Sub

  ''' <summary>
  ''' Covers only the ten trace-mask boxes, never chkDeleteOnLoad. Each box whose state actually
  ''' changes raises CheckedChanged, which marks the form dirty through modifica.
  ''' </summary>
  Private Sub selectDeselectAll(ByVal val As Boolean)

    chkErrors.Checked = val
    chkInformation.Checked = val
    chkStackTrace.Checked = val
    chkService.Checked = val
    chkServiceDetail.Checked = val
    chkOperation.Checked = val
    chkOperationDetail.Checked = val
    chkStartStop.Checked = val
    chkExternalSystem.Checked = val
    chkSecurity.Checked = val

  End Sub


End Class
End Namespace
