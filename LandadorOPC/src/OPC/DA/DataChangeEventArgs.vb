' Adds a master quality value to the write-complete arguments. The master error, item array and
' error array go straight to the base constructor, so a data-change handler reads them through the
' same inherited properties.
Namespace OPC.DA
    Public Class DataChangeEventArgs
        Inherits WriteCompleteEventArgs

        Private ReadOnly mMasterQuality As Integer
        '------------------------------------------
        Public ReadOnly Property MasterQuality() As Integer
            Get
                Return Me.mMasterQuality
            End Get
        End Property
        '------------------------------------------
        Friend Sub New(ByVal masterError As Integer, ByVal masterQuality As Integer, ByVal OPCItems() As OPCItem, ByVal errors() As Integer)
            MyBase.New(masterError, OPCItems, errors)
            mMasterQuality = masterQuality
        End Sub
        '------------------------------------------
    End Class

End Namespace
