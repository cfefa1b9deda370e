' Immutable event arguments for a cancel-complete notification, pairing a transaction ID with a
' client group handle. Both values are fixed by the Friend constructor, so only code in this
' assembly can create one, and handlers can only read it.
Namespace OPC.DA

    Friend Class CancelCompleteEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Assigned only in the constructor, so every handler sharing this instance sees the same
        ''' value.
        ''' </summary>
        Private ReadOnly mTransactionID As Integer
        Private ReadOnly mGroupHandleClient As Integer
        '------------------------------------------
        Public ReadOnly Property TransactionID() As Integer
            Get
                Return mTransactionID
            End Get
        End Property
        '-----------------------
        Public ReadOnly Property GroupHandleClient() As Integer
            Get
                Return Me.mGroupHandleClient
            End Get
        End Property
        '------------------------------------------
        Friend Sub New(ByVal transactionID As Integer, ByVal groupHandleClient As Integer)
            MyBase.New()
            mTransactionID = transactionID
            mGroupHandleClient = groupHandleClient
        End Sub

    End Class

End Namespace
