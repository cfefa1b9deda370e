Imports Landador.ImageList
Imports Landador.Network
Imports Landador.Extensions
Imports System.Windows.Forms
Imports System.Threading

Imports Opc.Ua
Imports Opc.Ua.Client

Namespace OPCUA.Controls

    ''' <summary>
    ''' Tree of computers, workgroups and typed hosts that discovers OPC UA servers on demand.
    ''' Double-clicking an address or endpoint node raises GetOPCServer.
    ''' </summary>
    Public Class BrowseNet

        ''' <summary>
        ''' Espanso marks a node whose children are already built, so BeforeExpand does not clear
        ''' and rebuild them.
        ''' </summary>
        Private Class BrowserNode : Inherits TreeNode

            Private mEspanso As Boolean = False
            Private mNomeServer As String ' Contiene il nome del server OPC 

            Public Sub New(ByVal text As String)
                MyBase.New(text)
            End Sub

            Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
                MyBase.New(text, imageIndex, selectedImageIndex)
            End Sub

            Public Property Espanso() As Boolean
                Get
                    Return mEspanso
                End Get
                Set(ByVal value As Boolean)
                    mEspanso = value
                End Set
            End Property

            Public Property NomeServer() As String
                Get
                    Return mNomeServer
                End Get
                Set(ByVal value As String)
                    mNomeServer = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' These values are image-list indexes and also the node type. BeforeExpand and DoubleClick
        ''' dispatch on ImageIndex, so changing a value changes behaviour.
        ''' </summary>
        Private Enum Icona

            PC = 0
            Network = 1
            Domain = 2
            PallinoBlu = 3
            ServerOPC = 4
            ManualNetwork = 5
            Info = 6
            ServerOPC2 = 7

            LockOpen = 8
            LockClose = 9

        End Enum

        Private Const FAKE As String = "Fake"

        ''' <summary>
        ''' url is the text of an address node. endpoint is either a discovered EndpointDescription
        ''' or a minimal one without security.
        ''' </summary>
        Public Event GetOPCServer(sender As Object, url As String, endpoint As Opc.Ua.EndpointDescription)

        ''' <summary>
        ''' Set on every mouse press. A value of 2 means the press was the second click of a
        ''' double-click.
        ''' </summary>
        Private mClicks As Integer ' Conterrà il numero di click effettuati con il mouse sull'ultimo nodo

        Private mConfiguration As Opc.Ua.ApplicationConfiguration
        ''' <summary>
        ''' Milliseconds, used for FindServers only. getEndpoints uses its own literal of 2000.
        ''' </summary>
        Private ReadOnly mDiscoveryTimeout As Integer = 2000
        ''' <summary>
        ''' Results of a discovery are attached to whatever node this field holds when they arrive.
        ''' </summary>
        Private mServerNode As BrowserNode

        ''' <summary>
        ''' Rebuilds the whole tree, so expansion state and typed hosts are lost.
        ''' </summary>
        Public Overrides Sub Refresh()
            MyBase.Refresh()
            tv.Nodes.Clear()
            init()
        End Sub

        Public Sub New()
            ' Chiamata richiesta dal Progettazione componenti.
            InitializeComponent()
            ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent.
            init()
        End Sub

        ''' <summary>
        ''' The image list must be assigned before nodes are added, because nodes refer to it by
        ''' index.
        ''' </summary>
        Private Sub init()
            Dim il As New Landador.ImageList.IconImageListNet
            tv.ImageList = il.ImageList()

            ' Aggiunta computer locale
            Dim myPC As New BrowserNode(Risorse.TestiLoc.PCLocale, Icona.PC, Icona.PC)
            myPC.Nodes.Add(FAKE)     ' Aggiungo un Fake Node affinchè il treeView mostri il bottone (+) per espandere il nodo
            tv.Nodes.Add(myPC)

            ' Creazione liste client ethernet
            Dim nw As New Landador.Network.NetResource
            ' PER ADESSO (e forse per sempre) MODIFICO IL CODICE IN QUELLO DI ACCOPPIAMENTO CON NETWORK NEIGHBORHOOD DI WINDOWS.
            ' NetResourceCollection dei workgroup.
            For Each lnr As Landador.Network.NetResource In nw.Children
                ' se è diverso da web
                If lnr.ShortName.ToLower.IndexOf("web") = -1 AndAlso
                    lnr.ShortName.ToLower.IndexOf("terminal") = -1 Then
                    ' Aggiungo il Workgroup
                    Dim myDom As New BrowserNode(lnr.ShortName, Icona.Network, Icona.Network)
                    ' The NetResource is kept so the workgroup's computers can be enumerated on
                    ' first expand.
                    myDom.Tag = lnr
                    myDom.Espanso = False
                    myDom.Nodes.Add(FAKE)
                    tv.Nodes.Add(myDom)
                End If
            Next

            ' Aggiunta Connessione Manuale
            Dim Manual As New BrowserNode(Risorse.TestiLoc.ConnManuale, Icona.ManualNetwork, Icona.ManualNetwork)
            tv.Nodes.Add(Manual)

        End Sub

        ''' <summary>
        ''' Without a configuration, or with no well-known discovery URLs, the stack's default
        ''' discovery URLs are used.
        ''' </summary>
        Public Sub Initialize(configuration As ApplicationConfiguration)
            mConfiguration = configuration
        End Sub

        Private Sub tv_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeExpand

            Dim currentNode As BrowserNode = e.Node
            If Not currentNode.Espanso Then
                ' Removes the FAKE placeholder before real children are added.
                currentNode.Nodes.Clear()

                Select Case currentNode.ImageIndex

                    Case Icona.Network ' Workgroup
                        Me.Cursor = Cursors.WaitCursor
                        Dim nrComputers As Landador.Network.NetResource = currentNode.Tag
                        For Each nrComputer As Landador.Network.NetResource In nrComputers.Children
                            ' Agrego un Computer
                            Dim myPC As New BrowserNode(nrComputer.ShortName, Icona.Domain, Icona.Domain)
                            ' The computer's children are filled right here. Its children are PC
                            ' nodes, which start server discovery on their own expand.
                            myPC.Espanso = True
                            currentNode.Nodes.Add(myPC)
                            For Each nrImpianto As Landador.Network.NetResource In nrComputer.Children
                                ' Agrego un impianto
                                Dim myImp As New BrowserNode(nrImpianto.ShortName, Icona.PC, Icona.PC)
                                myImp.Nodes.Add(FAKE)
                                myPC.Nodes.Add(myImp)
                            Next
                        Next
                        Me.Cursor = Cursors.Default
                    Case Icona.PC ' Computer locale
                        ' Returns immediately; servers are added later by onUpdateServers on the
                        ' UI thread.
                        getServers(currentNode)
                    Case Icona.PallinoBlu

                        If currentNode.Parent.Text <> Risorse.TestiLoc.PCLocale Then
                            Dim computer As String = currentNode.Parent.Text
                        End If
                    Case Else

                End Select
                ' Se un nodo è stato espanso una volta non espandiamolo più
                currentNode.Espanso = True
            End If

            ' Se il nodo era un Server Opc e stato espanso per due volte allora cancelliamolo il seocndo espanso
            ' è stato fatto per andare a capo automatico, il Server OPC bypassa l'espansione e visualizza la Configurazione.
            If mClicks = 2 AndAlso currentNode.ImageIndex = Icona.ServerOPC Then e.Cancel = True

        End Sub

        Private Sub tv_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeCollapse

            ' Se il nodo era un Server Opc e stato espanso per due volte allora cancelliamolo il seocndo espanso
            ' è stato fatto per andare a capo automatico, il Server OPC bypassa l'espansione e visualizza la Configurazione.
            If mClicks = 2 AndAlso e.Node.ImageIndex = Icona.ServerOPC Then
                ' Resetting the counter means only the collapse caused by this double-click is
                ' suppressed.
                mClicks = 0
                e.Cancel = True
            End If

        End Sub

        Private Sub tv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.DoubleClick

            ' Conterrà il TreeNode in cui è avvenuto il doppio clck
            Dim myClickNode As TreeNode = tv.SelectedNode

            If myClickNode Is Nothing Then Return

            Select Case myClickNode.ImageIndex

                Case Icona.ManualNetwork ' Doppio click sulla connessione manuale

                    ' Permettiamo l'editing dell'etichetta del nodo
                    tv.LabelEdit = True

                    ' Cancelliamo il testo del nodo
                    myClickNode.Text = String.Empty
                    ' Iniziamo l'editing del nodo
                    myClickNode.BeginEdit()

                Case Icona.ServerOPC2 ' Doppio click su di un server OPC

                    ' No endpoints were fetched for this address, so a minimal endpoint with no
                    ' security is sent.
                    If myClickNode.Nodes.Count = 0 Then
                        ' Se non esiste ho la necessità di creare un endpoint minimal e inizializzare la connessione
                        Dim myEndpoint As New EndpointDescription(myClickNode.Text)
                        myEndpoint.SecurityMode = Opc.Ua.MessageSecurityMode.None
                        myEndpoint.SecurityPolicyUri = "http://opcfoundation.org/UA/SecurityPolicy#None"
                        RaiseEvent GetOPCServer(Me, myClickNode.Text, myEndpoint)

                    Else
                        ' The first endpoint in the order the server returned them.
                        RaiseEvent GetOPCServer(Me, myClickNode.Text, myClickNode.Nodes(0).Tag)
                    End If

                Case Icona.LockOpen, Icona.LockClose ' Nodi compatibili con la visualizzazione dell'endpoint

                    ' The parent is the address node, so its text is the URL.
                    RaiseEvent GetOPCServer(Me, myClickNode.Parent.Text, myClickNode.Tag)

            End Select

        End Sub

        Private Sub tv_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tv.MouseDown
            mClicks = e.Clicks
        End Sub

        ''' <summary>
        ''' The typed host becomes a new PC child of the manual node, and the manual node gets its
        ''' label back.
        ''' </summary>
        Private Sub tv_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tv.AfterLabelEdit

            Dim currentNode As BrowserNode = e.Node

            ' Conterrà il testo da aggiungere all'etichetta del nodo
            Dim myText As String = e.Label

            ' Disabilitiamo l'editing del nod
            tv.LabelEdit = False

            ' Non modificare l'etichetta del nodo.
            e.CancelEdit = True

            ' Cambiamo l'etichetta del nodo con Connessione Manuale
            currentNode.Text = Risorse.TestiLoc.ConnManuale
            ' Escape, or a confirmed edit with no host, adds no node.
            If String.IsNullOrEmpty(myText) Then Return

            ' Creazione di un nodo temporaneo collegato alla connessione manuale
            Dim temp As New BrowserNode(myText, Icona.PC, Icona.PC)
            temp.Nodes.Add(FAKE)
            currentNode.Nodes.Add(temp)
            ' Forzo l'espansione del nodo Temporaneo
            currentNode.Espanso = True
            ' Espanso is set first, so BeforeExpand does not clear the new child.
            currentNode.Expand()
            tv.SelectedNode = temp

        End Sub

        ''' <summary>
        ''' Tries each discovery URL in order and returns the first endpoint list obtained. Returns
        ''' Nothing if every URL fails.
        ''' </summary>
        Private Function getEndpoints(server As ApplicationDescription) As EndpointDescriptionCollection

            Dim endpoints As EndpointDescriptionCollection = Nothing
            Dim client As DiscoveryClient = Nothing

            For Each url As String In server.DiscoveryUrls

                ' fix up malformed URLs.
                If url.StartsWith("https") AndAlso Not url.EndsWith("/discovery") Then
                    url += "/discovery"
                End If

                Try

                    ' The System.ServiceModel.EndpointAddress constructor requires a valid url. 
                    ' Attempting to connect to an invalid url will throw an exception (e.g. 'file://....').
                    ' This is handled in the catch below which will
                    ' display a message to the user indicating that the endpoint is invalid. If valid, attempts
                    ' to connect to the endpoint.
                    Dim configuration As EndpointConfiguration = EndpointConfiguration.Create(mConfiguration)
                    configuration.OperationTimeout = 2000
                    client = DiscoveryClient.Create(New Uri(url), configuration)
                    endpoints = client.GetEndpoints(Nothing)

                Catch ex As Exception
                    'If the Endpoint fetch fails, note the error in the console
                    Opc.Ua.Utils.Trace("DISCOVERY ERROR - Could not fetch endpoints from url: {0}. Error=({2}){1}", url, ex.Message, ex.GetType())
                Finally
                    If client IsNot Nothing Then client.Close()
                End Try

                If endpoints IsNot Nothing Then
                    Exit For
                End If

            Next

            Return endpoints

        End Function

        ''' <summary>
        ''' Runs on the UI thread; the network calls run on a thread-pool thread.
        ''' </summary>
        Private Sub getServers(nodo As BrowserNode)

            Me.Cursor = Cursors.WaitCursor
            mServerNode = nodo
            Dim computer As String
            If nodo.Text = Risorse.TestiLoc.PCLocale Then
                ' The local node's label is display text, so the real host name is substituted
                ' into the URLs.
                computer = System.Net.Dns.GetHostName
            Else
                computer = nodo.Text
            End If


            ' Aggiungi Nodo : Ricerca in corso
            Dim myInfo As New BrowserNode(Risorse.TestiLoc.GetServers.FormatWith(computer), Icona.Info, Icona.Info)
            myInfo.ForeColor = Drawing.Color.Gray
            myInfo.Espanso = True
            ' This info node stays until the first server is added under this node.
            nodo.Nodes.Add(myInfo)

            ' If no configuration is provided, create a default one.
            Dim discoveryUrls As StringCollection = Nothing
            If mConfiguration IsNot Nothing AndAlso mConfiguration.ClientConfiguration IsNot Nothing Then
                discoveryUrls = mConfiguration.ClientConfiguration.WellKnownDiscoveryUrls
            End If

            If discoveryUrls Is Nothing OrElse discoveryUrls.Count = 0 Then
                discoveryUrls = New StringCollection(Opc.Ua.Utils.DiscoveryUrls)
            End If

            ' expand URLs with the computer name.
            Dim urls As New StringCollection()

            For Each discoveryUrl In discoveryUrls
                urls.Add(Opc.Ua.Utils.Format(discoveryUrl, computer))
            Next

            ' runs the async operation on a thread pool task.
            ThreadPool.QueueUserWorkItem(AddressOf onDiscoverServers, urls)

        End Sub

        ''' <summary>
        ''' Stops at the first URL where FindServers succeeds, even if it returns no servers. An
        ''' exception is only traced and no UI update follows.
        ''' </summary>
        Private Sub onDiscoverServers(ByVal state As Object)

            Try

                ' crack the state.
                Dim discoveryUrls As IList(Of String) = TryCast(state, IList(Of String))

                If discoveryUrls Is Nothing Then Return

                ' try each Uri.
                For Each discoveryUrl In discoveryUrls

                    ' URLs that cannot be parsed are skipped.
                    Dim uri As Uri = Opc.Ua.Utils.ParseUri(discoveryUrl)

                    If uri IsNot Nothing Then
                        ' success if discover any contactable servers.
                        If discoverServers(uri) Then
                            Return
                        End If
                    End If
                Next

                ' no servers found.
                onUpdateServers(Nothing)
            Catch e As Exception
                Opc.Ua.Utils.Trace(e, "Unexpected error discovering servers.")
            End Try

        End Sub

        ''' <summary>
        ''' Returns True whenever FindServers answers, regardless of how many servers it returns.
        ''' Returns False on any exception.
        ''' </summary>
        Private Function discoverServers(discoveryUrl As Uri) As Boolean

            ' create default configuration.
            Dim configuration As EndpointConfiguration = EndpointConfiguration.Create(mConfiguration)
            configuration.OperationTimeout = mDiscoveryTimeout

            Dim servers As ApplicationDescriptionCollection = Nothing
            Dim client As DiscoveryClient = Nothing

            Try

                ' create the client.
                client = DiscoveryClient.Create(
                discoveryUrl,
                configuration
            )

                ' Possiamo scegliere se restituire tutti i server, scegliere se filtrare per Server discovery
                servers = client.FindServers(Nothing)

                ' rimuoviamo i Server che non sono OPC
                For i As Integer = servers.Count - 1 To 0 Step -1

                    ' The loop runs backwards so RemoveAt does not skip the element that follows.
                    If servers(i).ApplicationType = ApplicationType.DiscoveryServer Then
                        servers.RemoveAt(i)
                    End If

                Next

                ' return the results.
                onUpdateServers(servers)
                Return True
            Catch ex As Exception
                'If the Servers could not be fetched, note the error in the console
                Opc.Ua.Utils.Trace("DISCOVERY ERROR - Could not fetch servers from url: {0}. Error=({2}){1}", discoveryUrl, ex.Message, ex.GetType())
                Return False
            Finally
                If client IsNot Nothing Then
                    client.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Called from the worker thread and re-entered on the UI thread.
        ''' </summary>
        Private Sub onUpdateServers(ByVal state As Object)

            ' marshal the call to the correct thread.
            If Me.InvokeRequired Then
                ' BeginInvoke posts the call and returns, so the worker does not wait for the tree
                ' update.
                BeginInvoke(New WaitCallback(AddressOf onUpdateServers), state)
                Return
            End If

            Dim servers As ApplicationDescriptionCollection = TryCast(state, ApplicationDescriptionCollection)

            If mServerNode IsNot Nothing Then

                Dim myServerNode As BrowserNode = mServerNode
                ' controllo che il nodo non sia vuoto
                Dim mustClear As Boolean = (myServerNode.Nodes.Count = 1) AndAlso (myServerNode.Nodes(0).ImageIndex = Icona.Info)

                If servers IsNot Nothing Then
                    For Each server As ApplicationDescription In servers
                        ' This runs on the UI thread and fetches endpoints over the network. The
                        ' UI waits for each server until it answers or times out.
                        Dim sNode As BrowserNode = getServerNode(server)
                        ' The info node is removed only once, just before the first server node is
                        ' added.
                        If mustClear Then
                            myServerNode.Nodes.Clear() ' cancellazione nodo informativo
                            mustClear = False
                        End If
                        myServerNode.Nodes.Add(sNode)
                    Next
                End If

                ' No server was added: the searching node gives way to the "no server" node.
                If mustClear Then myServerNode.Nodes.Clear()

                ' add fake node.
                If myServerNode.Nodes.Count = 0 Then
                    Dim myInfo2 As New BrowserNode(Risorse.TestiLoc.NoServer, Icona.Info, Icona.Info)
                    myInfo2.ForeColor = Drawing.Color.Gray
                    myInfo2.Espanso = True
                    myServerNode.Nodes.Add(myInfo2)
                End If

                myServerNode = Nothing
                Me.Cursor = Cursors.Default
            End If

        End Sub

        ''' <summary>
        ''' Builds one node per distinct address, with the endpoint nodes under each address
        ''' prebuilt.
        ''' </summary>
        Private Function getServerNode(server As ApplicationDescription) As BrowserNode

            Dim myNodeServer As New BrowserNode(server.ApplicationName.Text, Icona.ServerOPC, Icona.ServerOPC)
            myNodeServer.Tag = server

            ' Aggiunta dei nodi Endpoint: Skipp del discovery
            Dim uris As New List(Of String)()

            For Each url As String In server.DiscoveryUrls

                ' strip off the discovery portion of the string - do not want to duplicate endpoints.
                If url.EndsWith("/discovery") Then
                    url = url.Substring(0, url.Length - "/discovery".Length)
                End If

                ' An address listed both with and without /discovery produces only one node.
                If Not uris.Contains(url) Then
                    uris.Add(url)
                End If

            Next

            ' fetch the set of suitable endpoints supported by the server.
            Dim endpoints As EndpointDescriptionCollection = getEndpoints(server)

            For Each uri As String In uris

                ' create node for Uri.
                Dim myUriNode As New BrowserNode(uri, Icona.ServerOPC2, Icona.ServerOPC2)

                ' Each address must be an absolute URI. New Uri throws otherwise, and nothing in
                ' this method catches it.
                Dim discoveryUri As New Uri(uri)

                If endpoints IsNot Nothing Then
                    For Each endpoint As EndpointDescription In endpoints

                        Dim endpointUri As New Uri(endpoint.EndpointUrl)
                        ' Endpoints are matched by scheme only, so addresses with the same scheme
                        ' list the same endpoints.
                        If endpointUri.Scheme = discoveryUri.Scheme Then

                            Dim endpointNode As New BrowserNode(
                            "{0} - {1}".FormatWith(
                                endpoint.SecurityMode.ToString(),
                                Opc.Ua.SecurityPolicies.GetDisplayName(endpoint.SecurityPolicyUri)
                            )
                        )

                            ' Definsico immagini di blocco prima di inserire i nodi
                            Dim icon As Icona = If(endpoint.SecurityMode = MessageSecurityMode.None, Icona.LockOpen, Icona.LockClose)
                            endpointNode.ImageIndex = icon
                            endpointNode.SelectedImageIndex = icon

                            ' This EndpointDescription is what GetOPCServer passes when the
                            ' endpoint is double-clicked.
                            endpointNode.Tag = endpoint
                            myUriNode.Nodes.Add(endpointNode)

                        End If

                    Next
                End If

                ' Inserisco il padre dell'Uri
                myNodeServer.Nodes.Add(myUriNode)
                ' Children are prebuilt, so the node is marked as expanded to keep BeforeExpand
                ' from clearing them.
                myUriNode.Espanso = True

            Next

            myNodeServer.Espanso = True

            Return myNodeServer

        End Function

        Private Sub cmsNetBrowseRefresh_Click(sender As Object, e As EventArgs)
            Refresh()
        End Sub

    End Class

End Namespace
