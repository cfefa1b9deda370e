' Event arguments carrying a master error code, an item array and an error-code array. The Friend
' constructor stores them, read-only properties expose them, and DataChangeEventArgs reuses all
' three by inheriting this class.
Namespace OPC.DA

    Public Class WriteCompleteEventArgs
        Inherits EventArgs

        Private ReadOnly mMasterError As Integer
        Private ReadOnly mOPCItems() As OPCItem
        Private ReadOnly mErrors() As Integer
        '------------------------------------------
        Public ReadOnly Property MasterError() As Integer
            Get
                Return Me.mMasterError
            End Get
        End Property
        '-----------------------
        Public ReadOnly Property OPCItems() As OPCItem()
            Get
                Return Me.mOPCItems
            End Get
        End Property
        '------------------------
        Public ReadOnly Property Errors() As Integer()
            Get
                Return Me.mErrors
            End Get
        End Property
        '-----------------------
        Friend Sub New(ByVal masterError As Integer, ByVal OPCItems() As OPCItem, ByVal errors() As Integer)
            MyBase.New()
            mMasterError = masterError
            ' Arrays are stored by reference, not copied, so later changes to their elements by
            ' the caller or a handler show through OPCItems and Errors.
            mOPCItems = OPCItems
            mErrors = errors
        End Sub
        '------------------------------------------
    End Class

End Namespace
