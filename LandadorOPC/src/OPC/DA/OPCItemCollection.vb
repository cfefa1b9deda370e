' Holds the items of one group, keyed by each item's client handle as a string, so an item can be
' found by the handle the server echoes back. Add creates the item bound to the owning group.
' ChangeKey keeps the key in step when OPCItem.ClientHandle changes. Remove detaches the item from
' the group. Lookups by item ID scan the whole list.
Imports System.Collections.Generic

Namespace OPC.DA
Public Class OPCItemCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, OPCItem)

    Private ReadOnly mGroup As OPCGroup
    Friend Sub New(ByVal group As OPCGroup)
        mGroup = group
    End Sub

    ''' <summary>
    ''' The key is computed from the current handle, so a handle changed without ChangeKey would
    ''' leave the item stored under its old key.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal item As OPCItem) As String
        Return item.ClientHandle.ToString()
    End Function

    Public Sub ChangeKey(ByVal item As OPCItem, ByVal newKey As Integer)
        MyBase.ChangeItemKey(item, newKey.ToString())
    End Sub

    Public Function Add(ByVal itemID As String, ByVal clientHandle As Integer) As OPCItem
        If String.IsNullOrWhiteSpace(itemID) Then
            Throw New Exception(Risorse.TestiDLL.OPCItemCollection_Add1)
        Else
            ' A clientHandle of -1 makes OPCItem generate one; a handle already present makes the
            ' base Add throw.
            Dim item As New OPCItem(itemID, mGroup, clientHandle)
            MyBase.Add(item)
            Return item
        End If
    End Function

    ''' <summary>
    ''' Shadows, not Overrides, so a removal through a base-class reference skips the Parent reset.
    ''' </summary>
    Public Shadows Sub Remove(ByVal item As OPCItem)
        MyBase.Remove(item)
        item.Parent = Nothing
    End Sub

    Public ReadOnly Property Parent() As OPCGroup
        Get
            Return mGroup
        End Get
    End Property

    ''' <summary>
    ''' Searches by item ID, not by key. It is a linear scan, the first match wins, and it returns
    ''' Nothing if there is none.
    ''' </summary>
    Public ReadOnly Property ItemByItemID(ByVal itemID As String) As OPCItem
        Get
            For Each item As OPCItem In Me
                If item.ItemID = itemID Then Return item
            Next
            Return Nothing
        End Get
    End Property

    Public Function ContaninsItemID(ByVal itemID As String) As Boolean
        Return (Me.ItemByItemID(itemID) IsNot Nothing)
    End Function
End Class
End Namespace
