Imports Landador.OPC.Common

Namespace OPC.Controlli

    ''' <summary>
    ''' Tree of the OPC servers reachable from this PC: the local machine and the machines of the
    ''' network, each with its servers grouped by type. Levels are read when first expanded; a
    ''' double-click on a server raises GetOPCServer.
    ''' </summary>
    Public Class OPCNetBrowse
        Inherits UserControl

        Public Event GetOPCServer(ByVal name As OPCServerName, ByVal node As String, ByVal type As ServerType)

        Private WithEvents tv As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}

        ''' <summary>
        ''' A machine; Nome is empty for the local one.
        ''' </summary>
        Private Class NodoMacchina
            Inherits TreeNode
            Public Nome As String
            Public Sub New(text As String, nome As String)
                MyBase.New(text)
                Me.Nome = nome
                Nodes.Add(New TreeNode)
            End Sub
        End Class

        ''' <summary>
        ''' A container of the network (provider, domain, workgroup).
        ''' </summary>
        Private Class NodoRete
            Inherits TreeNode
            Public Risorsa As Network.NetResource
            Public Sub New(text As String, risorsa As Network.NetResource)
                MyBase.New(text)
                Me.Risorsa = risorsa
                Nodes.Add(New TreeNode)
            End Sub
        End Class

        ''' <summary>
        ''' The servers of one type on a machine.
        ''' </summary>
        Private Class NodoTipo
            Inherits TreeNode
            Public Macchina As String
            Public Tipo As ServerType
            Public Sub New(text As String, macchina As String, tipo As ServerType)
                MyBase.New(text)
                Me.Macchina = macchina
                Me.Tipo = tipo
                Nodes.Add(New TreeNode)
            End Sub
        End Class

        Private Class NodoServer
            Inherits TreeNode
            Public Server As OPCServerName
            Public Macchina As String
            Public Tipo As ServerType
        End Class

        Public Sub New()
            Controls.Add(tv)
            Refresh()
        End Sub

        ''' <summary>
        ''' Rebuilds the tree from its two roots; nothing is read until a node is expanded.
        ''' </summary>
        Public Overrides Sub Refresh()
            tv.Nodes.Clear()
            tv.Nodes.Add(New NodoMacchina("[" & Risorse.TestiDLL.PCLocale & "]", String.Empty))
            tv.Nodes.Add(New NodoRete("Rete", New Network.NetResource))
            MyBase.Refresh()
        End Sub

        Private Sub tv_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tv.BeforeExpand
            Dim n As TreeNode = e.Node
            ' Only a node still holding its plain placeholder child is read.
            If n.Nodes.Count <> 1 OrElse n.Nodes(0).GetType IsNot GetType(TreeNode) Then Exit Sub
            Cursor.Current = Cursors.WaitCursor
            tv.BeginUpdate()
            n.Nodes.Clear()
            Try
                If TypeOf n Is NodoMacchina Then
                    Dim nome As String = DirectCast(n, NodoMacchina).Nome
                    n.Nodes.Add(New NodoTipo("OPC Data Access 1.0", nome, ServerType.Data_Access_1_0))
                    n.Nodes.Add(New NodoTipo("OPC Data Access 2.0", nome, ServerType.Data_Access_2_0))
                    n.Nodes.Add(New NodoTipo("OPC Data Access 3.0", nome, ServerType.Data_Access_3_0))
                    n.Nodes.Add(New NodoTipo("OPC Alarms & Events", nome, ServerType.Alarm_Condition))
                ElseIf TypeOf n Is NodoTipo Then
                    Dim t As NodoTipo = DirectCast(n, NodoTipo)
                    For Each s As OPCServerName In OPCServerBrowser.GetOPCServers(t.Macchina, t.Tipo)
                        n.Nodes.Add(New NodoServer With {.Text = s.ToString, .Server = s, .Macchina = t.Macchina, .Tipo = t.Tipo})
                    Next
                ElseIf TypeOf n Is NodoRete Then
                    For Each r As Network.NetResource In DirectCast(n, NodoRete).Risorsa.Children
                        If r.ResourceType = Network.RESOURCE_DISPLAYTYPE.SERVER Then
                            n.Nodes.Add(New NodoMacchina(r.ShortName, r.ShortName))
                        Else
                            n.Nodes.Add(New NodoRete(r.RemoteName, r))
                        End If
                    Next
                End If
            Catch ex As Exception
                n.Nodes.Add(Risorse.TestiDLL.NetBrowseErrEnumerazione & ": " & ex.Message)
            Finally
                tv.EndUpdate()
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        Private Sub tv_DoubleClick(sender As Object, e As EventArgs) Handles tv.DoubleClick
            Dim s As NodoServer = TryCast(tv.SelectedNode, NodoServer)
            If s IsNot Nothing Then RaiseEvent GetOPCServer(s.Server, s.Macchina, s.Tipo)
        End Sub

    End Class

End Namespace
