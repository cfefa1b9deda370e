' Holds the subscriptions of one session keyed by name. Each added subscription gets the session
' as its parent, and a generated name when its own name is null, empty or already taken.
Imports Landador.Risorse

Namespace OPCUA
Public Class SubscriptionUACollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, SubscriptionUA)

#Region " PROPRIETA' PRIVATE "
    Private ReadOnly mSession As SessionUA
#End Region

#Region " COSTRUTTORI "
    Friend Sub New(ByVal session As SessionUA)
        MyBase.New()
        mSession = session
    End Sub
#End Region

    Protected Overrides Function GetKeyForItem(ByVal item As SubscriptionUA) As String
        Return item.Name
    End Function

#Region " METODI PUBBLICI "
    ''' <summary> Utilizzato per cambiare il valore chiave di una sottoscrizione </summary>
    ''' <param name="item">Item da modificare</param>
    ''' <param name="newKey">Nuova chiave</param>
    ''' <remarks></remarks>
    Public Sub ChangeKey(ByVal item As SubscriptionUA, ByVal newKey As String)
        ChangeItemKey(item, newKey)
    End Sub
    Public Shadows Sub Add(ByVal subscription As SubscriptionUA)
        ' Se il nome è vuoto o esista già, ne genero uno corretto
        If String.IsNullOrEmpty(subscription.Name) OrElse Me.Contains(subscription.Name) Then
            subscription.Name = Me.GetValidName
        End If
        subscription.Parent = mSession
        MyBase.Add(subscription)
    End Sub
#End Region

#Region " PROPERTY PUBBLICHE "
    Public ReadOnly Property Parent() As SessionUA
        Get
            Return mSession
        End Get
    End Property

#End Region

#Region " METODI PRIVATI "
    ''' <summary>
    ''' Appends 1, 2, 3 and so on to the localized subscription label and returns the first result
    ''' that no existing subscription uses; if suffixes 1 and 2 are taken, it returns the label with
    ''' 3.
    ''' </summary>
    Public Function GetValidName() As String
        Dim indice As Integer = 0
        Dim outname As String
        Do
            indice += 1
            outname = TestiLoc.Sottoscrizione & indice
        Loop While Me.ContainsName(outname)  ' Cicla se trova unname

        Return outname
    End Function
    ''' <summary>
    ''' Compares each subscription's Name directly with a case-sensitive linear scan, instead of
    ''' looking up the collection key.
    ''' </summary>
    Public Function ContainsName(ByVal name As String) As Boolean
        For Each sot As SubscriptionUA In Me
            If sot.Name = name Then Return True
        Next

        Return False
    End Function
#End Region

End Class
End Namespace
