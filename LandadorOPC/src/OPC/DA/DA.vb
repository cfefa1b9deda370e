Imports System.Runtime.InteropServices

Namespace OPC.DA

    ''' <summary>
    ''' How a group gets its values: pushed by the server (Subscribed) or polled with a timer
    ''' through asynchronous or synchronous reads. The values are the indexes of the client's combo.
    ''' </summary>
    Public Enum ConnectionTypes
        [Private] = 0
        Subscribed = 1
        AsyncronousRead = 2
        SyncronousRead = 3
    End Enum

    Public Delegate Sub StatusChangedEventHandler(sender As Object, e As StatusChangedEventArgs)
    Public Delegate Sub DataChangeEventHandler(sender As Object, e As DataChangeEventArgs)
    Public Delegate Sub WriteCompleteEventHandler(sender As Object, e As WriteCompleteEventArgs)
    Public Delegate Sub UpdatedEventHandler(sender As Object, e As UpdatedEventArgs)
    Friend Delegate Sub CancelCompleteEventHandler(sender As Object, e As CancelCompleteEventArgs)

    ''' <summary>
    ''' One property of an item as IOPCItemProperties.QueryAvailableProperties lists it.
    ''' </summary>
    Public Class OPCProperty
        Friend mPropertyID As Integer
        Friend mDescription As String
        Friend mDataType As VarEnum

        Public ReadOnly Property PropertyID As Integer
            Get
                Return mPropertyID
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return mDescription
            End Get
        End Property
        Public ReadOnly Property DataType As VarEnum
            Get
                Return mDataType
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Value of one item property (Data is Nothing when Error is not 0).
    ''' </summary>
    Public Class OPCPropertyData
        Friend mPropertyID As Integer
        Friend mError As Integer
        Friend mData As Object

        Public ReadOnly Property PropertyID As Integer
            Get
                Return mPropertyID
            End Get
        End Property
        Public ReadOnly Property [Error] As Integer
            Get
                Return mError
            End Get
        End Property
        Public ReadOnly Property Data As Object
            Get
                Return mData
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Item ID under which an item property can be read as an item of its own.
    ''' </summary>
    Public Class OPCPropertyItemID
        Friend mPropertyID As Integer
        Friend mError As Integer
        Friend mItemID As String

        Public ReadOnly Property PropertyID As Integer
            Get
                Return mPropertyID
            End Get
        End Property
        Public ReadOnly Property [Error] As Integer
            Get
                Return mError
            End Get
        End Property
        Public ReadOnly Property ItemID As String
            Get
                Return mItemID
            End Get
        End Property
    End Class

End Namespace
