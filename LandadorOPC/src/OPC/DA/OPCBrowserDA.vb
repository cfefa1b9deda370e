Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace OPC.DA

    ''' <summary>
    ''' Walks a DA server's address space through IOPCBrowseServerAddressSpace. The position is the
    ''' server's; MoveTo always starts from the root.
    ''' </summary>
    Public Class OPCBrowserDA
        Implements IDisposable

        ''' <summary>
        ''' Browses an OPC DA server's item namespace through the browse interface held in this one
        ''' field, which every member uses. The browse position lives in the server, not in this
        ''' object. Move calls change that position, so GetBranch, GetLeaf and GetItemID answer for
        ''' wherever the last move left it. MoveTo gives an absolute path by going to the root and
        ''' then descending one branch name at a time.
        ''' </summary>
        Private mBrowse As IOPCBrowseServerAddressSpace

        Friend Sub New(server As IOPCServer)
            ' The CType cast throws InvalidCastException when the server object does not expose
            ' the browse interface.
            mBrowse = CType(server, IOPCBrowseServerAddressSpace)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mBrowse = Nothing
        End Sub

        Public ReadOnly Property Organization As OPC_NAMESPACE_TYPE
            Get
                Dim ns As OPC_NAMESPACE_TYPE
                mBrowse.QueryOrganization(ns)
                Return ns
            End Get
        End Property

        Public Sub MoveToRoot()
            ' Per OPC DA, moving TO with an empty name goes to the root of the namespace.
            mBrowse.ChangeBrowsePosition(OPC_BROWSE_DIRECTION.TO, String.Empty)
        End Sub

        Public Sub MoveUp()
            mBrowse.ChangeBrowsePosition(OPC_BROWSE_DIRECTION.UP, String.Empty)
        End Sub

        Public Sub MoveDown(branch As String)
            mBrowse.ChangeBrowsePosition(OPC_BROWSE_DIRECTION.DOWN, branch)
        End Sub

        Public Sub MoveTo(branches As String())
            MoveToRoot()
            For Each branch As String In branches
                MoveDown(branch)
            Next
        End Sub

        Public Function GetBranch() As List(Of String)
            Return browse(OPC_BROWSE_TYPE.BRANCH)
        End Function

        Public Function GetLeaf() As List(Of String)
            Return browse(OPC_BROWSE_TYPE.LEAF)
        End Function

        ''' <summary>
        ''' Fully qualified item ID of a branch or leaf name at the current position.
        ''' </summary>
        Public Function GetItemID(name As String) As String
            Dim itemID As String = Nothing
            mBrowse.GetItemID(name, itemID)
            Return itemID
        End Function

        Private Function browse(type As OPC_BROWSE_TYPE) As List(Of String)
            Dim names As New List(Of String)
            Dim e As IEnumString = Nothing
            ' An empty filter, a VT_EMPTY data type and access rights of 0 request every name of
            ' the given type, unfiltered.
            mBrowse.BrowseOPCItemIDs(type, String.Empty, CShort(VarEnum.VT_EMPTY), 0, e)
            ' A server may return no enumerator, and then the list stays empty.
            If e Is Nothing Then Return names
            Dim name(0) As String
            ' Each call fetches a single name. Any result other than 0, such as S_FALSE at the
            ' end, stops the loop.
            Do While e.Next(1, name, IntPtr.Zero) = 0
                names.Add(name(0))
            Loop
            ReleaseServer(e)
            Return names
        End Function

    End Class

End Namespace
