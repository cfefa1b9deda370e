Imports System.Collections.ObjectModel

Namespace OPC.DA

    ''' <summary>
    ''' Groups of one server, keyed by client handle as text.
    ''' </summary>
    Public Class OPCGroupCollection
        Inherits KeyedCollection(Of String, OPCGroup)

        Private ReadOnly mServer As OPCServerDA

        Friend Sub New(server As OPCServerDA)
            mServer = server
        End Sub

        Protected Overrides Function GetKeyForItem(item As OPCGroup) As String
            Return item.ClientHandle.ToString
        End Function

        ''' <summary>
        ''' Called before the group's handle changes, so the old key is still found.
        ''' </summary>
        Public Sub ChangeKey(group As OPCGroup, newKey As Integer)
            MyBase.ChangeItemKey(group, newKey.ToString)
        End Sub

        ''' <summary>
        ''' A clientHandle of -1 takes an automatic handle. Blank or duplicate names are refused.
        ''' </summary>
        Public Overloads Function Add(name As String, updateRate As Integer, deadband As Single, localeID As Integer, timeBias As Integer, clientHandle As Integer) As OPCGroup
            If String.IsNullOrEmpty(name) Then Throw New Exception(Risorse.TestiDLL.OPCGroupCollection_Add1)
            If ContainsName(name) Then Throw New Exception(Risorse.TestiDLL.OPCGroupCollection_Add2)
            Dim group As New OPCGroup(name, mServer, clientHandle)
            With group
                .UpdateRate = updateRate
                .Deadband = deadband
                .LocaleID = localeID
                .TimeBias = timeBias
            End With
            MyBase.Add(group)
            Return group
        End Function

        Public Overloads Function Add(name As String) As OPCGroup
            Return Add(name, 1000, 0, 0, 0, -1)
        End Function

        Public Function ContainsName(name As String) As Boolean
            For Each group As OPCGroup In Me
                If group.Name = name Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' First free name of the form Gruppo1, Gruppo2, ...
        ''' </summary>
        Public Function GetValidName() As String
            Dim index As Integer = 0
            Do
                index += 1
                Dim name As String = Risorse.TestiDLL.Gruppo & index
                If Not ContainsName(name) Then Return name
            Loop
        End Function

        Public ReadOnly Property Parent As OPCServerDA
            Get
                Return mServer
            End Get
        End Property

    End Class

    ''' <summary>
    ''' DA servers keyed by ID as text. A server in the collection knows it, so changing its ID
    ''' rekeys it.
    ''' </summary>
    Public Class OPCServerDACollection
        Inherits KeyedCollection(Of String, OPCServerDA)

        Protected Overrides Function GetKeyForItem(item As OPCServerDA) As String
            Return item.ID.ToString
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As OPCServerDA)
            MyBase.InsertItem(index, item)
            item.mServers = Me
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).mServers = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each server As OPCServerDA In Me
                server.mServers = Nothing
            Next
            MyBase.ClearItems()
        End Sub

        Public Sub ChangeKey(server As OPCServerDA, newKey As String)
            MyBase.ChangeItemKey(server, newKey)
        End Sub

        Public Sub AddRange(servers As IEnumerable(Of OPCServerDA))
            For Each server As OPCServerDA In servers
                Add(server)
            Next
        End Sub

    End Class

End Namespace
