' Keeps a WinForms tree of OPC connections in step with the OPC library objects it shows: DA
' servers hold groups, groups hold items, and AE servers hold subscriptions. The add methods
' create the library object, register it in its owner collection or in mOPCClientGUI, then wrap it
' in a node. setStato pushes connection states down to children on disconnect and up to parents on
' connect. elimina disposes objects and removes nodes depth-first. updateGlobalList rebuilds the
' shared mGlobalGridItems list for the grid, using mSelectedNode to skip rebuilds that are not
' needed, and it is also what turns mRefreshGridEnabled back on in several paths.
#Region " Imports "
Imports Landador.OPC.DA
Imports Landador.Utility
Imports Landador.OPC.Common
Imports Landador.OPC.AE
#End Region

Partial Friend Class frmClientOPC
    Inherits System.Windows.Forms.Form

#Region " Membri "

    'Oggetti che gestiscono OPC DA e AE

#End Region

#Region " Metodi Privati "

    ''' <summary>
    ''' Applies a connection state to the object behind a node, chosen by node kind. Disconnecting
    ''' always cascades to children. Connecting a server cascades only when rami is True. Connecting
    ''' a child first brings its parent up through a recursive call. Returns False for unhandled
    ''' node kinds or after an error has been shown; the results of the recursive calls over
    ''' children are not checked.
    ''' </summary>
    Private Function setStato(ByVal nodo As TreeNode, ByVal stato As ConnectionState, Optional ByVal rami As Boolean = False) As Boolean

        Select Case getTipoNodo(nodo)
            Case TipoNodo.ServerAE

                Try
                    ' Children are disconnected first, while the server connection still exists,
                    ' and only then the server itself.
                    If stato = ConnectionState.Disconnected Then
                        For Each nodoS As TreeNode In nodo.Nodes
                            setStato(nodoS, stato, rami)
                        Next
                        DirectCast(nodo, NodoServerAE).Server.Disconnect()

                    Else
                        DirectCast(nodo, NodoServerAE).Server.Connect()
                        ' The client name comes from the application configuration and is set once
                        ' the connection is open.
                        DirectCast(nodo, NodoServerAE).Server.ClientName = Configurazione.App.Nome

                        ' With rami False, connecting a server leaves its subscriptions in
                        ' whatever state they already have.
                        If rami Then
                            For Each nodoS As TreeNode In nodo.Nodes
                                setStato(nodoS, stato, rami)
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ShowError(nodo.Text, ex, True)
                    Return False
                End Try

            Case TipoNodo.Sottoscrizione
                Try
                    Select Case stato
                        Case ConnectionState.Disconnected
                            DirectCast(nodo, NodoSottoscrizione).Sottoscrizione.SetStatus(stato)
                        Case ConnectionState.Connected, ConnectionState.Subscribed
                            ' OrElse short-circuits, so the parent is touched only when it is not
                            ' connected. For a server node, setStato with Subscribed just calls
                            ' Connect, because rami defaults to False. If that fails, the error
                            ' has already been shown and SetStatus is skipped.
                            If DirectCast(nodo.Parent, NodoServerAE).Server.Connected OrElse setStato(nodo.Parent, ConnectionState.Subscribed) Then
                                DirectCast(nodo, NodoSottoscrizione).Sottoscrizione.SetStatus(stato)
                            End If
                    End Select
                Catch ex As Exception
                    ShowError(nodo.Text, ex, True)
                    Return False
                End Try

            Case TipoNodo.ServerDA
                Try
                    ' Same sequence as the AE server case: groups go down before the server does,
                    ' and they are brought up only when rami is set.
                    If stato = ConnectionState.Disconnected Then
                        For Each nodoG As TreeNode In nodo.Nodes
                            setStato(nodoG, stato, rami)
                        Next
                        DirectCast(nodo, NodoServerDA).Server.Disconnect()
                    Else
                        DirectCast(nodo, NodoServerDA).Server.Connect()
                        DirectCast(nodo, NodoServerDA).Server.ClientName = Configurazione.App.Nome

                        If rami Then
                            For Each nodoG As TreeNode In nodo.Nodes
                                setStato(nodoG, stato, rami)
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ShowError(nodo.Text, ex, True)
                    Return False
                End Try

            Case TipoNodo.Gruppo
                Try
                    Select Case stato
                        Case ConnectionState.Disconnected
                            'quando imposto lo stato a disconnected, seguo anche la sottoscrizione, in modo da rimuoverlo
                            DirectCast(nodo, NodoGruppo).Gruppo.SetStatus(stato, True)
                        Case ConnectionState.Connected, ConnectionState.Subscribed
                            ' Example: the group is asked to be Subscribed under a disconnected
                            ' server. setStato(server, Subscribed) connects the server, returns
                            ' True, and the group then gets SetStatus(Subscribed, rami).
                            If DirectCast(nodo.Parent, NodoServerDA).Server.Connected OrElse setStato(nodo.Parent, ConnectionState.Subscribed) Then
                                If rami Then
                                    DirectCast(nodo, NodoGruppo).Gruppo.SetStatus(stato, True)
                                Else
                                    DirectCast(nodo, NodoGruppo).Gruppo.SetStatus(stato, False)
                                End If

                            End If
                    End Select
                Catch ex As Exception
                    ShowError(nodo.Text, ex, True)
                    Return False
                End Try

            Case TipoNodo.Item
                Try
                    Select Case stato
                        ' Disconnecting an item only sets its own status; the group is left as it
                        ' is.
                        Case ConnectionState.Disconnected
                            DirectCast(nodo, NodoItem).Item.Status = stato
                        Case ConnectionState.Connected
                            ' Connected only needs the group to be Connected or Subscribed. If the
                            ' group is Disconnected, it is first raised to Connected, which may in
                            ' turn connect the server.
                            If DirectCast(nodo.Parent, NodoGruppo).Gruppo.Status <> ConnectionState.Disconnected OrElse setStato(nodo.Parent, ConnectionState.Connected) Then
                                DirectCast(nodo, NodoItem).Item.Status = stato
                            End If
                        Case ConnectionState.Subscribed
                            ' Subscribed needs the group to be Subscribed exactly. Example: item
                            ' Subscribed, group Connected, server connected. setStato(group,
                            ' Subscribed) calls SetStatus(Subscribed, False), returns True, and
                            ' the item becomes Subscribed.
                            If DirectCast(nodo.Parent, NodoGruppo).Gruppo.Status = ConnectionState.Subscribed OrElse setStato(nodo.Parent, ConnectionState.Subscribed) Then
                                DirectCast(nodo, NodoItem).Item.Status = stato
                            End If
                    End Select
                Catch ex As Exception
                    ShowError(nodo.Text, ex, True)
                    Return False
                End Try

            ' Any node kind not matched above is reported as failure without an error message.
            Case Else
                Return False

        End Select

        Return True
    End Function

    ''' <summary>
    ''' Removes a node and its library object. The object is disposed, taken out of the collection
    ''' that owns it, and the node is taken off the tree. Server nodes recurse over their children
    ''' first. Any exception is shown with the node text and turns into False.
    ''' </summary>
    Private Function elimina(ByVal nodo As TreeNode) As Boolean
        Try
            Dim tipo As TipoNodo
            tipo = getTipoNodo(nodo)

            Select Case tipo
                Case TipoNodo.ServerAE
                    Dim ns As NodoServerAE
                    ns = DirectCast(nodo, NodoServerAE)

                    ' Redraw and grid refresh are held off while nodes disappear. TreeView counts
                    ' nested BeginUpdate calls, so the calls made by child removals stay balanced.
                    tvConnessioni.BeginUpdate()
                    mRefreshGridEnabled = False

                    ' disconnette dal server, elimina i riferimenti agli eventi , a sottoscrizioni e items
                    ns.Server.Dispose()

                    ' Backwards, as for DA servers: each elimina removes its node from nodo.Nodes.
                    For i As Integer = nodo.Nodes.Count - 1 To 0 Step -1
                        elimina(nodo.Nodes(i))
                    Next
                    ' Takes the server out of the client-wide list that aggiungiServerAE put it
                    ' in. Its node is removed only after all its children are gone.
                    mOPCClientGUI.ServersAE.Remove(ns.Server)
                    ns.Remove()

                    tvConnessioni.EndUpdate()

                    mRefreshGridEnabled = True

                    ns = Nothing

                Case TipoNodo.Sottoscrizione
                    Dim ns As NodoSottoscrizione
                    Dim nodoParent As TreeNode
                    ' Plain assignment relies on an implicit narrowing conversion from TreeNode. A
                    ' node of any other type would throw here and be caught below.
                    ns = nodo
                    nodoParent = nodo.Parent

                    tvConnessioni.BeginUpdate()
                    mRefreshGridEnabled = False

                    ' The subscription is disposed, then removed from its server's Subscriptions
                    ' by the string form of its ClientHandle, then dropped from the tree.
                    ns.Sottoscrizione.Dispose()

                    'togliamo dell'elenco e rimuoviamolo dal treeview
                    ns.Sottoscrizione.Parent.Subscriptions.Remove(ns.Sottoscrizione.ClientHandle.ToString)
                    ns.Remove()

                    tvConnessioni.EndUpdate()

                    ' No grid rebuild is needed here: subscription nodes bind their own
                    ' notification lists and never feed mGlobalGridItems.
                    mRefreshGridEnabled = True

                    ns = Nothing

                Case TipoNodo.ServerDA
                    Dim ns As NodoServerDA
                    ns = DirectCast(nodo, NodoServerDA)

                    tvConnessioni.BeginUpdate()
                    mRefreshGridEnabled = False

                    ' disconnette dal server, elimina i riferimenti agli eventi , a gruppi e items
                    ns.Server.Dispose()

                    ' Going backwards is needed because each call removes the child from
                    ' nodo.Nodes. With children at 0, 1, 2, removing index 0 moves the old index 1
                    ' to 0, so a forward loop would next visit the old child 2 and skip one.
                    For i As Integer = nodo.Nodes.Count - 1 To 0 Step -1
                        elimina(nodo.Nodes(i))
                    Next
                    mOPCClientGUI.ServersDA.Remove(ns.Server)
                    ns.Remove()

                    tvConnessioni.EndUpdate()

                    mRefreshGridEnabled = True

                    ns = Nothing

                Case TipoNodo.Gruppo
                    Dim ng As NodoGruppo
                    Dim nodoParent As TreeNode
                    ng = DirectCast(nodo, NodoGruppo)
                    nodoParent = nodo.Parent

                    tvConnessioni.BeginUpdate()
                    mRefreshGridEnabled = False

                    ' The group is keyed in its server's Groups by its ClientHandle string, the
                    ' same way subscriptions are keyed.
                    ng.Gruppo.Dispose()

                    'togliamo dell'elenco e rimuoviamolo dal treeview
                    ng.Gruppo.Parent.Groups.Remove(ng.Gruppo.ClientHandle.ToString)
                    ng.Remove()

                    tvConnessioni.EndUpdate()
                    'aggiorna griglia e vocine di menu
                    updateGlobalList(nodoParent, True)

                    ng = Nothing
                Case TipoNodo.Item
                    Dim ni As NodoItem
                    Dim nodoParent As TreeNode
                    nodoParent = nodo.Parent
                    ni = DirectCast(nodo, NodoItem)

                    ' Items are removed from their group's Items by object reference, not by a
                    ' key.
                    ni.Item.Dispose()

                    'togliamo dell'elenco e rimuoviamolo dal treeview
                    ni.Item.Parent.Items.Remove(ni.Item)
                    ni.Remove()
                    ' Refills the grid from the owning group so the removed row disappears.
                    updateGlobalList(nodoParent, True)
            End Select
            Return True
        Catch ex As Exception
            ShowError(nodo.Text, ex, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a top-level node for a DA server and selects it, which raises AfterSelect and refreshes
    ''' the grid and browse panel. The server's SynchronizingObject is the GUI object's own one when
    ''' set, otherwise this form.
    ''' </summary>
    Private Function aggiungiNodoServerDA(ByVal s As OPCServerDA) As NodoServerDA
        Dim ns As NodoServerDA

        ns = New NodoServerDA(s, mOPCClientGUI)
        tvConnessioni.Nodes.Add(ns)
        If mOPCClientGUI.SynchronizingObject Is Nothing Then
            s.SynchronizingObject = Me
        Else
            s.SynchronizingObject = mOPCClientGUI.SynchronizingObject
        End If
        ns.EnsureVisible()
        tvConnessioni.SelectedNode = ns

        Return ns
    End Function

    Private Function aggiungiNodoServerAE(ByVal s As OPCServerAE) As NodoServerAE
        Dim ns As NodoServerAE

        ns = New NodoServerAE(s, mOPCClientGUI)
        tvConnessioni.Nodes.Add(ns)
        If mOPCClientGUI.SynchronizingObject Is Nothing Then
            s.SynchronizingObject = Me
        Else
            s.SynchronizingObject = mOPCClientGUI.SynchronizingObject
        End If
        ns.EnsureVisible()
        tvConnessioni.SelectedNode = ns

        Return ns
    End Function

    Private Function aggiungiNodoGruppo(ByVal ns As NodoServerDA, ByVal gruppo As OPCGroup) As NodoGruppo
        Dim ng As NodoGruppo

        ng = New NodoGruppo(gruppo, mOPCClientGUI)

        ns.Nodes.Add(ng)
        ng.EnsureVisible()
        ' The parent server node is selected, not the new group, so the grid lists items from
        ' every group of that server.
        tvConnessioni.SelectedNode = ns

        Return ng
    End Function

    Private Function aggiungiNodoItem(ByVal ng As NodoGruppo, ByVal item As OPCItem) As NodoItem
        Dim ni As NodoItem

        ni = New NodoItem(item, mOPCClientGUI)
        ng.Nodes.Add(ni)
        ni.EnsureVisible()
        ' Selecting the item raises AfterSelect, which maps to the group but skips the refill when
        ' that group was already shown. The forced call after it makes sure the new item appears.
        tvConnessioni.SelectedNode = ni
        updateGlobalList(ng, True)

        Return ni
    End Function

    ''' <summary>
    ''' Builds every node before a single AddRange, then selects the last one. An empty list makes
    ''' the index -1 and throws ArgumentOutOfRangeException after nothing has been added.
    ''' </summary>
    Private Sub aggiungiNodiItems(ByVal ng As NodoGruppo, ByVal items As List(Of OPCItem))
        Dim ni As NodoItem
        Dim lniG As New List(Of NodoItem)

        For Each item As OPCItem In items
            lniG.Add(New NodoItem(item, mOPCClientGUI))
        Next

        ng.Nodes.AddRange(lniG.ToArray())
        ni = lniG(lniG.Count - 1)
        ni.EnsureVisible()
        tvConnessioni.SelectedNode = ni
        updateGlobalList(ng, True)
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one selects the group itself and does not scroll to any item,
    ''' so an empty collection is harmless.
    ''' </summary>
    Private Sub aggiungiNodiItems(ByVal ng As NodoGruppo, ByVal items As OPCItemCollection)
        Dim lniG As New List(Of NodoItem)

        For Each item As OPCItem In items
            lniG.Add(New NodoItem(item, mOPCClientGUI))
        Next

        ng.Nodes.AddRange(lniG.ToArray())
        tvConnessioni.SelectedNode = ng

        updateGlobalList(ng, True)
    End Sub

    Private Function aggiungiNodoSottoscrizione(ByVal ns As NodoServerAE, ByVal sottoscrizione As Subscription) As NodoSottoscrizione
        Dim nsott As NodoSottoscrizione

        nsott = New NodoSottoscrizione(sottoscrizione, mOPCClientGUI)
        ns.Nodes.Add(nsott)
        nsott.EnsureVisible()
        tvConnessioni.SelectedNode = ns

        Return nsott
    End Function
    ''' <summary>
    ''' The server is registered in ServersDA before its node exists, so elimina finds it there to
    ''' remove it later.
    ''' </summary>
    Private Function aggiungiServerDA(ByVal name As OPCServerName, ByVal node As String) As NodoServerDA
        Dim s As OPCServerDA

        'non c'è il server lo creiamo
        'Aggiungiamo un server e lo aggiungiamo al treeview
        s = New OPCServerDA(name, node)
        mOPCClientGUI.ServersDA.Add(s)
        Return aggiungiNodoServerDA(s)
    End Function

    Private Function aggiungiServerDA(ByVal progID As String, ByVal node As String) As NodoServerDA
        Dim s As OPCServerDA

        'non c'è il server lo creiamo
        'Aggiungiamo un server e lo aggiungiamo al treeview
        s = New OPCServerDA(progID, node)
        mOPCClientGUI.ServersDA.Add(s)
        Return aggiungiNodoServerDA(s)

    End Function

    ''' <summary>
    ''' Creates the group with explicit parameters and -1 as the last argument, then applies the
    ''' requested status. Asking for Connected or Subscribed under a disconnected server makes
    ''' setStato connect that server.
    ''' </summary>
    Private Function aggiungiGruppo(ByVal ns As NodoServerDA, ByVal name As String, ByVal status As ConnectionState, ByVal requestedUpdateRate As Integer, ByVal connectionType As ConnectionTypes, ByVal deadband As Single, ByVal localID As Integer, ByVal timeBias As Integer) As NodoGruppo
        Dim g As OPCGroup
        Dim ng As NodoGruppo

        'non c'è il gruppo lo creiamo
        'Aggiungiamo il gruppo e lo aggiungiamo al treeview
        g = ns.Server.Groups.Add(name, requestedUpdateRate, deadband, localID, timeBias, -1)
        ng = aggiungiNodoGruppo(ns, g)
        g.ConnectionType = connectionType

        'aggiorniamo lo stato del gruppo se è diverso da quello che ho ricevuto
        setStato(ng, status)

        Return ng
    End Function

    ''' <summary>
    ''' The starting state follows the server: Subscribed when it is connected, Disconnected
    ''' otherwise, so adding a group never opens a connection on its own.
    ''' </summary>
    Private Function aggiungiGruppo(ByVal ns As NodoServerDA, ByVal name As String) As NodoGruppo
        Dim g As OPCGroup
        Dim ng As NodoGruppo

        'non c'è il gruppo lo creiamo
        'Aggiungiamo il gruppo e lo aggiungiamo al treeview
        g = ns.Server.Groups.Add(name)
        ng = aggiungiNodoGruppo(ns, g)

        'aggiorniamo lo stato del gruppo se è diverso da quello che ho ricevuto
        If ns.Server.Connected Then
            setStato(ng, ConnectionState.Subscribed)
        Else
            setStato(ng, ConnectionState.Disconnected)
        End If

        ' Assigned after setStato; Subscribed is the type that receives data changes.
        g.ConnectionType = ConnectionTypes.Subscribed

        Return ng
    End Function

    Private Function aggiungiItem(ByVal ng As NodoGruppo, ByVal itemID As String) As NodoItem
        ' Passes -1 as the client handle, the same value the other add calls in this file use.
        Return aggiungiItem(ng, itemID, -1)
    End Function

    Private Function aggiungiItem(ByVal ng As NodoGruppo, ByVal itemID As String, ByVal clientHandle As Integer) As NodoItem
        Dim item As OPCItem
        Dim ni As NodoItem

        'non c'è l'item lo creiamo
        'Aggiungiamo l'item e lo aggiungiamo al treeview

        item = ng.Gruppo.Items.Add(itemID, clientHandle)
        ni = aggiungiNodoItem(ng, item)

        Return ni

    End Function
    ''' <summary>
    ''' Mirrors the detailed aggiungiGruppo overload. A requested Connected or Subscribed status may
    ''' connect the AE server through setStato.
    ''' </summary>
    Private Function aggiungiSottoscrizione(ByVal ns As NodoServerAE, ByVal name As String, ByVal status As ConnectionState, ByVal bufferTime As Integer, ByVal maxSize As Integer) As NodoSottoscrizione
        Dim s As Subscription
        Dim ns1 As NodoSottoscrizione

        'non c'è la sottoscrizione la creiamo
        'Aggiungiamo la sottoscrizione e la aggiungiamo al treeview
        s = ns.Server.Subscriptions.Add(name, bufferTime, maxSize, -1)
        ns1 = aggiungiNodoSottoscrizione(ns, s)

        'aggiorniamo lo stato della sottoscrizione se è diverso da quello che ho ricevuto
        setStato(ns1, status)
        Return ns1
    End Function
    Private Function aggiungiSottoscrizione(ByVal ns As NodoServerAE, ByVal name As String) As NodoSottoscrizione
        Dim s As Subscription
        Dim ns1 As NodoSottoscrizione

        'non c'è la sottoscrizione la creiamo
        'Aggiungiamo la sottoscrizione e la aggiungiamo al treeview
        s = ns.Server.Subscriptions.Add(name)
        ns1 = aggiungiNodoSottoscrizione(ns, s)

        ' As for groups, a new subscription starts Subscribed only if its server is already
        ' connected.
        If ns.Server.Connected Then
            setStato(ns1, ConnectionState.Subscribed)
        Else
            setStato(ns1, ConnectionState.Disconnected)
        End If

        Return ns1
    End Function

    ''' <summary>
    ''' Registers every ID in the library group first, then adds all nodes in one batch. The new
    ''' items are returned unconnected so the caller can connect them together.
    ''' </summary>
    Private Function aggiungiItems(ByVal ng As NodoGruppo, ByVal itemIDs As List(Of String)) As List(Of OPCItem)
        Dim ni As OPCItem
        Dim lOpcItems As New List(Of OPCItem)

        For Each itemID As String In itemIDs
            'non c'è l'item lo creiamo
            ni = ng.Gruppo.Items.Add(itemID, -1)
            lOpcItems.Add(ni)
        Next
        aggiungiNodiItems(ng, lOpcItems)

        Return lOpcItems
    End Function

    ''' <summary>
    ''' Adds items to the group implied by the current selection. That is the group itself, an
    ''' item's parent, or the only group of a selected DA server. The new items are then connected
    ''' to match the group's status.
    ''' </summary>
    Private Sub aggiungiItemNodoSelezionato(ByVal itemIDs As List(Of String))
        Dim nodo As TreeNode
        Dim ng As NodoGruppo = Nothing

        Dim lOpcItems As List(Of OPCItem)

        nodo = getSelectedNode()
        Cursor = Cursors.WaitCursor

        If nodo IsNot Nothing Then

            Select Case getTipoNodo(nodo)
                Case TipoNodo.ServerDA
                    ' A DA server with zero groups or with more than one is ambiguous, so the user
                    ' is asked to pick a group.
                    If nodo.Nodes.Count = 1 Then
                        ng = DirectCast(nodo.FirstNode, NodoGruppo)
                    Else
                        mOPCClientGUI.Logger.WriteError(Risorse.TestiLoc.SelezionareUnGruppo, True)
                        TabControl.SelectedIndex = 5
                        ' The cursor is restored before the early exit; otherwise the wait cursor
                        ' set above would stay.
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                Case TipoNodo.Gruppo
                    ng = DirectCast(nodo, NodoGruppo)
                Case TipoNodo.Item
                    ng = DirectCast(nodo.Parent, NodoGruppo)
            End Select

            lOpcItems = aggiungiItems(ng, itemIDs)
            Try
                ' A failure while connecting is shown, but the items stay in the group and in the
                ' tree.
                Select Case ng.Gruppo.Status
                    Case ConnectionState.Connected
                        ng.Gruppo.ConnectItems(lOpcItems, False)
                    Case ConnectionState.Subscribed
                        ng.Gruppo.ConnectItems(lOpcItems, True)
                    Case ConnectionState.Disconnected
                        'non faccio niente
                End Select
            Catch ex As Exception
                ShowError(ex)
            End Try
        End If
        mOPCClientGUI.Modificato = True
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Ritorna l'enumerazione relativa al tipo di nodo passato come parametro
    ''' </summary>
    Private Function getTipoNodo(ByVal nodo As TreeNode) As TipoNodo
        ' Compares exact runtime types. A subclass of any node class, or any other node, gets the
        ' default value of TipoNodo.
        Dim tipo As TipoNodo

        If nodo.GetType() Is GetType(NodoServerDA) Then
            tipo = TipoNodo.ServerDA
        ElseIf nodo.GetType() Is GetType(NodoGruppo) Then
            tipo = TipoNodo.Gruppo
        ElseIf nodo.GetType() Is GetType(NodoItem) Then
            tipo = TipoNodo.Item
        ElseIf nodo.GetType() Is GetType(NodoServerAE) Then
            tipo = TipoNodo.ServerAE
        ElseIf nodo.GetType() Is GetType(NodoSottoscrizione) Then
            tipo = TipoNodo.Sottoscrizione
        End If

        Return tipo
    End Function


    Private Function aggiungiServerAE(ByVal name As OPCServerName, ByVal node As String) As NodoServerAE
        Dim s As OPCServerAE

        'non c'è il server lo creiamo
        'Aggiungiamo un server e lo aggiungiamo al treeview
        s = New OPCServerAE(name, node)
        mOPCClientGUI.ServersAE.Add(s)
        Return aggiungiNodoServerAE(s)
    End Function

    Private Function aggiungiServerAE(ByVal progID As String, ByVal node As String) As NodoServerAE
        Dim s As OPCServerAE

        'non c'è il server lo creiamo
        'Aggiungiamo un server e lo aggiungiamo al treeview
        s = New OPCServerAE(progID, node)
        mOPCClientGUI.ServersAE.Add(s)
        Return aggiungiNodoServerAE(s)
    End Function

    ''' <summary>
    ''' Refreshes the grid without forcing, then switches the browse panel to match the selected
    ''' server kind. For groups, items and subscriptions the panel visibility is left as it is; only
    ''' the condition binding changes.
    ''' </summary>
    Private Sub tvConnessioni_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvConnessioni.AfterSelect

        updateGlobalList(e.Node)

        If e.Node IsNot Nothing Then

            Select Case getTipoNodo(e.Node)
                Case TipoNodo.ServerDA
                    'Scriviamo Visibile sotto
                    ctlBrowseDA.Visible = True
                    ctlBrowseAE.Visible = False
                    ctlBrowseDA.UpdateOPCServerList(DirectCast(e.Node, NodoServerDA).Server)
                    bsCondition.DataSource = Nothing
                Case TipoNodo.ServerAE
                    ctlBrowseDA.Visible = False
                    ctlBrowseAE.Visible = True
                    ctlBrowseAE.UpdateOPCServerList(DirectCast(e.Node, NodoServerAE).Server)
                    bsCondition.DataSource = Nothing
                Case TipoNodo.Sottoscrizione
                    bsCondition.DataSource = DirectCast(e.Node, NodoSottoscrizione).Sottoscrizione.Conditions
                Case TipoNodo.Gruppo, TipoNodo.Item
                    bsCondition.DataSource = Nothing
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Aggiorna la lista degli item da mostrare in View del nodo passato.
    ''' </summary>
    ''' <param name="nodo">Il nodo di cui mostrare gli item.</param>
    ''' <param name="force">Se True indica che la griglia deve essere aggiornata indipendentemente se il nodo è cambiato o meno rispetto a prima.</param>
    Private Sub updateGlobalList(ByVal nodo As TreeNode, Optional ByVal force As Boolean = False)
        ' Items are shown through their group. For example, clicking an item under group G passes
        ' G here.
        Dim ng As NodoGruppo

        Dim riempimento As Boolean

        riempimento = force

        If nodo IsNot Nothing AndAlso getTipoNodo(nodo) = TipoNodo.Item Then
            nodo = nodo.Parent
        End If

        ' Without force, a refill happens when exactly one of nodo and mSelectedNode is Nothing,
        ' when their kinds differ, or when they are different nodes of the same kind. Reselecting
        ' the group already shown skips the work.
        If Not riempimento Then
            If (mSelectedNode Is Nothing AndAlso nodo IsNot Nothing) OrElse (mSelectedNode IsNot Nothing AndAlso nodo Is Nothing) Then
                riempimento = True
            ElseIf getTipoNodo(nodo) = getTipoNodo(mSelectedNode) Then
                riempimento = Not (nodo Is mSelectedNode)
            Else
                riempimento = True
            End If
        End If

        ' A subscription binds its notifications and conditions directly and returns.
        ' mSelectedNode and the grid list stay unchanged.
        If nodo IsNot Nothing AndAlso getTipoNodo(nodo) = TipoNodo.Sottoscrizione Then
            bsEventNotification.DataSource = DirectCast(nodo, NodoSottoscrizione).Sottoscrizione.Notifications
            bsCondition.DataSource = DirectCast(nodo, NodoSottoscrizione).Sottoscrizione.Conditions
            Exit Sub
        Else
            If nodo IsNot Nothing Then
                bsEventNotification.DataSource = Nothing
                bsCondition.DataSource = Nothing
                ' An AE server only clears the bindings; the grid keeps whatever it last showed.
                If getTipoNodo(nodo) <> TipoNodo.ServerAE Then
                    If riempimento Then
                        'se il nodo selezionato è differente riempiamo la collezione globale
                        mGlobalGridItems.Clear()

                        If nodo IsNot Nothing Then
                            If getTipoNodo(nodo) = TipoNodo.Gruppo Then
                                mGlobalGridItems.AddRange(DirectCast(nodo, NodoGruppo).GridItems)

                                ' Sorting happens only when the shared comparer holds a column
                                ' index of zero or more; otherwise items keep tree order.
                                If GridItem.ComparaGridItem.Default.Colonna >= 0 Then
                                    mGlobalGridItems.Sort(GridItem.ComparaGridItem.Default)
                                End If
                            Else
                                ' Each child of a DA server node is converted to NodoGruppo; the
                                ' add methods here put only group nodes under a DA server.
                                For Each ng In DirectCast(nodo, NodoServerDA).Nodes
                                    mGlobalGridItems.AddRange(ng.GridItems)
                                Next

                                If GridItem.ComparaGridItem.Default.Colonna >= 0 Then
                                    mGlobalGridItems.Sort(GridItem.ComparaGridItem.Default)
                                End If
                            End If
                        End If

                        ' Recording the node is what lets later non-forced calls see that it is
                        ' already shown.
                        mSelectedNode = nodo
                        bsListGridItem.ResetBindings(False)
                        gridShowSort()
                        mRefreshGridEnabled = True
                    End If
                End If

            End If
        End If 'selezionato di tipo NodoSubscription


    End Sub

    ''' <summary>
    ''' Stores the click count for the collapse/expand handler and gives the tree focus, so
    ''' getSelectedNode reads the tree. A right click also selects the node under the pointer so
    ''' later commands act on it.
    ''' </summary>
    Private Sub tvConnessioni_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvConnessioni.MouseDown
        Dim n As TreeNode

        mClicks = e.Clicks

        ActiveControl = tvConnessioni
        If e.Button = Windows.Forms.MouseButtons.Right Then
            n = tvConnessioni.GetNodeAt(New Point(e.X, e.Y))
            If n IsNot Nothing Then
                tvConnessioni.SelectedNode = n
            End If
        End If
    End Sub

    Private Sub tvConnessioni_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvConnessioni.DoubleClick
        ' A double click opens the properties command instead of only toggling the node.
        msModificaProprietà.PerformClick()
    End Sub

    Private Sub tvConn_BeforeCollapseExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvConnessioni.BeforeCollapse, tvConnessioni.BeforeExpand
        ' Cancels the expand or collapse caused by a double click. mClicks is zeroed so only that
        ' one toggle is blocked and later keyboard toggles still work.
        If mClicks = 2 Then
            mClicks = 0
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Ritorna il nodo selezionato dall'utente in ordine di priorità:
    '''       1. Controllo in focus, nel caso in cui il controllo fosse il grid
    '''       2. Il nodo selezionato della treeview dei nodi.
    ''' </summary>
    ''' <returns>Ritorna il nodo selezionato</returns>
    Private Function getSelectedNode() As TreeNode
        Dim gi As GridItem

        ' When the grid has focus, its top selected row wins. Example: with one fixed row, TopRow
        ' 0 is the header and gives Nothing, while TopRow 3 gives the item node bound to row 3.
        If ActiveControl Is gridItemDA Then
            If gridItemDA.Selection.TopRow < gridItemDA.Rows.Fixed Then
                Return Nothing
            Else
                gi = gridItemDA.Rows(gridItemDA.Selection.TopRow).DataSource
                Return gi.NodoItem
            End If
        Else
            Return tvConnessioni.SelectedNode
        End If
    End Function

    Public Sub ShowError(ByVal ex As Exception)
        ' Shows the error with an empty caption.
        ShowError(String.Empty, ex, True)
    End Sub


#End Region

End Class
