' Edits the properties of one OPC UA subscription in a dialog. On load, init sets the icon, title,
' default buttons and input ranges, rendering copies the owner's colour, and toForm fills the
' fields. Every field change runs validazione, which updates error marks, the LifetimeCount
' minimum and the timeout labels, then marks the form modified. OK and Apply call applica, which
' writes the fields back only when the form is marked modified.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Landador.Controlli
Imports Landador.Extensions.ControlExtensions
Imports Landador.OPCUA
Imports Landador.Risorse

Namespace Finestre
Friend Class frmPropSubscription

#Region "                Proprieta' private"

    ''' <summary>
    ''' Subscription being edited; applica writes the field values straight into it.
    ''' </summary>
    Private mSottoscrizione As SubscriptionUA
    Private mNodoSottoscrizione As frmClientOPC.NodoSottoscrizione
    ''' <summary>
    ''' Set by every validation pass and cleared after loading or applying; applica does nothing
    ''' while it is False.
    ''' </summary>
    Private mModificato As Boolean
    Private mClientInstance As ClientInstance
    Private mEP As New ErrorProvider()
#End Region

#Region "   Costruttore e inizializzazione"
    ''' <summary>
    ''' Only stores the references; the fields are filled in frm_Load, so Owner and the loaded
    ''' controls are available.
    ''' </summary>
    Public Sub New(ns As frmClientOPC.NodoSottoscrizione, clientInstance As ClientInstance)
        InitializeComponent()
        mClientInstance = clientInstance
        mNodoSottoscrizione = ns
        mSottoscrizione = ns.Sottoscrizione
    End Sub

    Private Sub init()
        Icon = mClientInstance.Icon
        Text = " " & TestiLoc.TitoloPSott

        AcceptButton = NavigationBar.btnOK
        CancelButton = NavigationBar.btnCancel
        With txtPublishingInterval
            .Minimum = 1
            .Maximum = 50000
            .AddMinMaxToToolTip(TT)
        End With
        With txtKeepAliveCount
            .Minimum = 1
            .Maximum = 700000000
            .AddMinMaxToToolTip(TT)
        End With
        ' This minimum is only the starting value; validazione replaces it with three times
        ' KeepAliveCount on each change.
        With txtLifetimeCount
            .Minimum = 3
            .Maximum = 2100000000
            .AddMinMaxToToolTip(TT)
        End With

        With txtMaxNotifications
            .Minimum = 0
            .Maximum = 2100000000
            .AddMinMaxToToolTip(TT)
        End With
        With txtPriority
            .Minimum = 0
            .Maximum = Byte.MaxValue
            .AddMinMaxToToolTip(TT)
        End With
    End Sub

    Private Sub rendering()
        ' Keeps the system colour unless the owner uses a custom one.
        If Owner.BackColor <> SystemColors.Control Then BackColor = Owner.BackColor
    End Sub
#End Region

#Region "       Binding"
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        init()
        rendering()
        toForm()
    End Sub

    Private Sub toForm()
        With mSottoscrizione

            txtNome.Text = .Name
            chkPublishingEnabled.Checked = .PublishingEnabled
            txtPublishingInterval.SetValue(.PublishingInterval)
            txtKeepAliveCount.SetValue(.KeepAliveCount)
            txtLifetimeCount.SetValue(.LifetimeCount)
            txtMaxNotifications.SetValue(.MaxNotificationsPerPublish)
            txtPriority.SetValue(CInt(.Priority))

            ' bugfix se modifichiamo una subscription creata non appliciamo il nome della sottoscrizione
            Dim readOnly1 As Boolean = (.State <> SubscriptionState.Created)
            ' The name can be edited only while the subscription is still in the Created state.
            txtNome.ReadOnly = readOnly1

        End With
        ' Filling the fields raises the change handlers, which mark the form modified; this resets
        ' the flag and the button state after loading.
        modifica(False)
    End Sub

    Private Sub NavigationBar_ButtonOkClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonOkClick
        applica()
        Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    Private Sub applica()
        If mModificato Then
            With mSottoscrizione
                ' The tree node text is updated only when the name actually changes.
                If .Name <> txtNome.Text Then
                    .Name = txtNome.Text
                    mNodoSottoscrizione.Text = txtNome.Text
                End If
                .PublishingEnabled = chkPublishingEnabled.Checked
                .PublishingInterval = txtPublishingInterval.IntegerValue
                .KeepAliveCount = txtKeepAliveCount.UIntegerValue
                .LifetimeCount = txtLifetimeCount.UIntegerValue
                .MaxNotificationsPerPublish = txtMaxNotifications.UIntegerValue
                .Priority = txtPriority.ByteValue

                modifica(False)
                mClientInstance.Modificato = True
                ' A subscription still in the Created state, or one with no underlying
                ' Subscription object, only keeps the new values; otherwise Modify is called on
                ' it.
                If .State <> SubscriptionState.Created AndAlso .Subscription IsNot Nothing Then
                    .Subscription.Modify()
                End If

            End With

        End If
    End Sub

    Private Sub modifica(val As Boolean)
        mModificato = val
        With NavigationBar
            .btnOK.Enabled = isOK()
            ' OK depends only on validity, while Apply also needs pending changes.
            .btnApply.Enabled = isOK() AndAlso mModificato
        End With
    End Sub
#End Region

    Private Sub validazione(sender As Object, e As EventArgs) Handles _
        txtNome.TextChanged, chkPublishingEnabled.CheckedChanged, txtKeepAliveCount.TextChanged, txtLifetimeCount.TextChanged,
        txtPriority.TextChanged,
        txtPublishingInterval.TextChanged, txtMaxNotifications.TextChanged
        ' The checkbox is not a RegExTextBox2, so it skips error marking but still refreshes the
        ' labels.
        If TypeOf sender Is RegExTextBox2 Then
            With CType(sender, RegExTextBox2)
                If Not .IsValid Then
                    mEP.SetError(CType(sender, Control), .GetErrorMessage())
                Else
                    mEP.SetError(CType(sender, Control), String.Empty)
                End If
            End With
        End If
        ' bugfix per avvisare quanto vale nella specifica UA il  LifetimeCount dato che Prosys Opc UA Server non accetta valori minori di 3 volte dei KeepAliveCount.
        txtLifetimeCount.Minimum = txtKeepAliveCount.UIntegerValue * 3

        ' Ticks are 100 ns, so 10000 ticks make one millisecond. The interval in ms times the
        ' count gives the timeout, e.g. 1000 ms × 10 = 10000 ms, shown as 0.00:00:10.000.
        Dim ts As New TimeSpan(10000 * txtPublishingInterval.IntegerValue * txtKeepAliveCount.UIntegerValue)
        ' The format string shows days, hours, minutes, seconds and milliseconds. For example, 500
        ' ms with a LifetimeCount of 30 gives 15000 ms, shown as 0.00:00:15.000.
        lblKeepAliveCountMs.Text = ts.ToString("d\.hh\:mm\:ss\.fff")

        ts = New TimeSpan(10000 * txtPublishingInterval.IntegerValue * txtLifetimeCount.UIntegerValue)
        lblLifetimeCountMs.Text = ts.ToString("d\.hh\:mm\:ss\.fff")
        modifica(True)
    End Sub

    Private Function isOK() As Boolean
        ' A name is rejected when it differs from the current name and the parent's Subscriptions
        ' collection already contains it. Keeping the unchanged name never counts as a duplicate.
        Dim res As Boolean = txtNome.IsValid
        ' segnalo il doppione su nome
        If txtNome.Text <> mSottoscrizione.Name AndAlso mSottoscrizione.Parent.Subscriptions.Contains(txtNome.Text) Then
            res = False
        End If
        Return res
    End Function

End Class
End Namespace
