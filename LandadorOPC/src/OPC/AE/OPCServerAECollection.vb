Imports System.Collections.ObjectModel

Namespace OPC.AE

    ''' <summary>
    ''' AE servers keyed by ID as text. A server in the collection knows it, so changing its ID
    ''' rekeys it.
    ''' </summary>
    Public Class OPCServerAECollection
        Inherits KeyedCollection(Of String, OPCServerAE)

        ''' <summary>
        ''' Keys are the ID converted to text, so two servers whose IDs give the same text cannot
        ''' both be added: KeyedCollection throws ArgumentException on the second.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As OPCServerAE) As String
            Return item.ID.ToString
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As OPCServerAE)
            MyBase.InsertItem(index, item)
            ' The back-reference is set only after the base insert succeeds, so a rejected
            ' duplicate keeps its previous collection link.
            item.mServers = Me
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            ' The link is cleared while the item can still be reached by index, before the base
            ' removal drops it.
            Me(index).mServers = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each server As OPCServerAE In Me
                server.mServers = Nothing
            Next
            MyBase.ClearItems()
        End Sub

        ''' <summary>
        ''' ChangeItemKey is protected, so a server calls this to rekey itself; it throws
        ''' ArgumentException if the server is not in this collection.
        ''' </summary>
        Public Sub ChangeKey(server As OPCServerAE, newKey As String)
            MyBase.ChangeItemKey(server, newKey)
        End Sub

        Public Sub AddRange(servers As IEnumerable(Of OPCServerAE))
            For Each server As OPCServerAE In servers
                ' Adding stops at the first duplicate key, and the servers added before it stay in
                ' the collection.
                Add(server)
            Next
        End Sub

    End Class

End Namespace
