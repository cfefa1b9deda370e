' A Windows Forms control that shows an OPC UA server's endpoint URLs, its live sessions and its
' subscriptions in two grids. Initialize must be called before the control is useful: it stores
' the server, hooks its session and subscription managers through WithEvents, fills the URL combo
' and binds both grids to in-memory lists. Manager events can arrive on non-UI threads, so the
' handlers re-post themselves to the UI thread with BeginInvoke before touching the lists.
' Sessions are rebuilt wholesale on every event, while subscriptions are added or removed one at a
' time. Grid captions and header heights are applied once, on the first paint of the session grid.
Imports Landador.OPCUA.Server
Imports Opc.Ua

Namespace Controls
Partial Public Class ServerCtl

    Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    Private mServer As Opc.Ua.Server.StandardServer
    Private mConfiguration As Opc.Ua.ApplicationConfiguration
    ''' <summary>
    ''' Assigning these WithEvents fields in Initialize attaches the event handlers below, and
    ''' clearing them on Disposed detaches them, so the server stops calling into a disposed
    ''' control.
    ''' </summary>
    Private WithEvents mSessionManager As Opc.Ua.Server.ISessionManager
    Private WithEvents mSubscriptionManager As Opc.Ua.Server.ISubscriptionManager
    Private mSessionRows As New List(Of SessionRow)
    Private mSubscriptionList As New List(Of Opc.Ua.Server.Subscription)

    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
            ' Setting MyBase.BackColor raises OnBackColorChanged, which copies any non-default
            ' color to the grids' empty areas; only the default Control color is mapped to Window
            ' here instead.
            If value = SystemColors.Control Then
                grdSession.Styles.EmptyArea.BackColor = SystemColors.Window
                grdSubscription.Styles.EmptyArea.BackColor = SystemColors.Window
            End If
        End Set
    End Property

    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        MyBase.OnBackColorChanged(e)
        If BackColor <> SystemColors.Control Then
            grdSession.Styles.EmptyArea.BackColor = BackColor
            grdSubscription.Styles.EmptyArea.BackColor = BackColor
        End If
    End Sub

    Public Sub Initialize(server As Opc.Ua.Server.StandardServer, configuration As Opc.Ua.ApplicationConfiguration)
        mServer = server
        mSessionManager = mServer.CurrentInstance.SessionManager
        mSubscriptionManager = mServer.CurrentInstance.SubscriptionManager
        mConfiguration = configuration

        cmbUrl.Items.Clear()
        For Each e As EndpointDescription In mServer.GetEndpoints
            ' FindStringExact returns -1 when the text is absent, so a URL shared by several
            ' endpoints is listed only once.
            If cmbUrl.FindStringExact(e.EndpointUrl) = -1 Then
                cmbUrl.Items.Add(e.EndpointUrl)
            End If
        Next
        If cmbUrl.Items.Count > 0 Then cmbUrl.SelectedIndex = 0

        ' The binding sources wrap the lists themselves, so later changes to the lists appear in
        ' the grids only after ResetBindings.
        bsSessionRow.DataSource = mSessionRows
        bsSubscription.DataSource = mSubscriptionList
        updateSession()
        Dim subscriptions As IList(Of Opc.Ua.Server.Subscription) = mServer.CurrentInstance.SubscriptionManager.GetSubscriptions
        mSubscriptionList.AddRange(subscriptions)
        bsSubscription.ResetBindings(False)
    End Sub


    Private Sub ServerCtl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        mSessionManager = Nothing
        mSubscriptionManager = Nothing
    End Sub

    Private Sub btnToClipboard_Click(sender As Object, e As EventArgs) Handles btnToClipboard.Click
        Clipboard.SetDataObject(cmbUrl.Text)
    End Sub

    Private Delegate Sub updateSessionHandler()
    ''' <summary>
    ''' Activation and closing both lead to a full rebuild, so the session and reason arguments are
    ''' not used.
    ''' </summary>
    Private Sub mSessionManager_Events(session As Opc.Ua.Server.Session, reason As Opc.Ua.Server.SessionEventReason) Handles mSessionManager.SessionActivated, mSessionManager.SessionClosing
        If InvokeRequired Then
            Dim d As New updateSessionHandler(AddressOf updateSession)
            ' BeginInvoke queues the refresh on the UI thread and returns at once, so the server
            ' thread is not held while the grid redraws.
            BeginInvoke(d)
            Exit Sub
        End If
        updateSession()
    End Sub
    Private Sub updateSession()
        With mSessionRows
            ' Each session is wrapped in a new SessionRow built from the server and the session,
            ' replacing every row from the previous refresh.
            .Clear()
            For Each s As Opc.Ua.Server.Session In mSessionManager.GetSessions
                Dim row As New SessionRow(mServer, s)
                .Add(row)
            Next
        End With
        bsSessionRow.ResetBindings(False)

    End Sub
    Private Delegate Sub SubscriptionManagerEvent(subscription As Opc.Ua.Server.Subscription, deleted As Boolean)
    Private Sub mSubscriptionManager_Events(subscription As Opc.Ua.Server.Subscription, deleted As Boolean) Handles mSubscriptionManager.SubscriptionCreated, mSubscriptionManager.SubscriptionDeleted
        If InvokeRequired Then
            Dim d As New SubscriptionManagerEvent(AddressOf mSubscriptionManager_Events)
            ' The same handler is queued again on the UI thread with the original arguments, and
            ' then runs the list update there.
            BeginInvoke(d, subscription, deleted)
            Exit Sub
        End If

        ' The deleted flag alone chooses between removal and addition; Remove does nothing if the
        ' subscription is not in the list.
        If (deleted) Then
            mSubscriptionList.Remove(subscription)
        Else
            mSubscriptionList.Add(subscription)
        End If

        bsSubscription.ResetBindings(False)
    End Sub

    Private Sub grd_Paint(sender As Object, e As PaintEventArgs) Handles grdSession.Paint
        ' A Static local in an instance method is kept per control instance, so captions and
        ' header heights are set only on this control's first paint.
        Static fisrt As Boolean = True

        If fisrt Then
            setGridCaptionName()
            With grdSession
                ' Header height grows by 20 percent, for example 20 becomes 24, and the
                ' subscription grid copies it so both headers match.
                Dim h As Integer = .Rows(0).HeightDisplay * 1.2
                .Rows(0).HeightDisplay = h
                grdSubscription.Rows(0).HeightDisplay = h
            End With
            fisrt = False
        End If
    End Sub

    Private Sub setGridCaptionName()

        With grdSession
            .Cols("ID").Caption = Risorse.TestiOpcUa.IdSessione
            .Cols("Name").Caption = Risorse.TestiComuni.Nome
            .Cols("User").Caption = Risorse.TestiComuni.Utente
            .Cols("LastContactTimeToString").caption = Risorse.TestiOpcUa.UltimoContatto
            .Cols("AppName").Caption = Risorse.TestiOpcUa.NomeApplicazione
        End With
        With grdSubscription
            .Cols("Id").Caption = Risorse.TestiOpcUa.IsSottoscrizione
            .Cols("Session.Name").Caption = Risorse.TestiOpcUa.Sessione
            .Cols("PublishingInterval").Caption = Risorse.TestiOpcUa.PublishingInterval
            .Cols("MonitoredItemCount").Caption = Risorse.TestiOpcUa.MonitoredItemCount
            .Cols("NextSequenceNumber").Caption = Risorse.TestiOpcUa.NextSequenceNumber
        End With

    End Sub


    Private Sub grdSubscription_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles grdSubscription.GetUnboundValue
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid = grdSubscription
        ' Columns 2 and 5 are unbound; each row's DataSource is its bound Subscription, from which
        ' the session name or the next sequence number is read.
        If e.Col = 2 OrElse e.Col = 5 Then
            Dim s As Opc.Ua.Server.Subscription = grdSubscription.Rows.Item(e.Row).DataSource
            If e.Col = 2 Then
                e.Value = s.Session.SessionDiagnostics.SessionName
            Else
                e.Value = s.Diagnostics.NextSequenceNumber
            End If
        End If

    End Sub

End Class
End Namespace
