' Holds the items of one subscription keyed by their ID as text. Each added item gets the owning
' subscription as its parent, and an item whose ID is already taken is renumbered first.
Namespace OPCUA
Public Class ItemUACollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, ItemUA)

#Region " PROPRIETA' PRIVATE "
    Private ReadOnly mSubscription As SubscriptionUA
#End Region

#Region " COSTRUTTORI "
    Friend Sub New(ByVal subscription As SubscriptionUA)
        MyBase.New()

        mSubscription = subscription
    End Sub
#End Region

#Region " STRUMENTI PER LA CHIAVE "
    Protected Overrides Function GetKeyForItem(ByVal item As ItemUA) As String
        Return item.ID.ToString
    End Function

    ''' <summary>
    ''' ItemUA.ID calls this before storing the new ID, so the entry is still found under its old
    ''' key.
    ''' </summary>
    Public Sub ChangeKey(ByVal item As ItemUA, ByVal newKey As String)
        ChangeItemKey(item, newKey)
    End Sub

    Public Shadows Sub Add(ByVal item As ItemUA)
        If Me.Contains(item.ID.ToString) Then
            item.ID = getID()
        End If
        item.Parent = Me.mSubscription
        MyBase.Add(item)
    End Sub
#End Region

#Region " PROPERTY PUBBLICHE "
    Public ReadOnly Property Parent() As SubscriptionUA
        Get
            Return mSubscription
        End Get
    End Property
#End Region

#Region " METODI PRIVATI "
    Private Function getID() As UInteger
        ' The static counter keeps its value between calls on this collection and advances to the
        ' first unused key; with keys 1 and 2 taken, it returns 3.
        Static inc As UInteger = 0

        Do
            inc += 1
        Loop While Me.Contains(inc.ToString)

        Return inc
    End Function
#End Region

End Class
End Namespace
