' Stand-in for the Landador.Network.NetResource class of the network neighbourhood, whose nodes the
' stand-in of the Windows network neighbourhood (stubs/Network, NetNeighbourhood) gives: a network, the
' workgroup of this machine and this computer.

Namespace Network

    ''' <summary>
    ''' A node of the network neighbourhood: the root (New()), a network, a workgroup or a computer.
    ''' </summary>
    Friend Class NetResource

        Private ReadOnly mRemoteName As String
        Private ReadOnly mLevel As Integer
        Private mChildren As List(Of NetResource)

        ''' <summary>The root of the network neighbourhood.</summary>
        Public Sub New()
            Me.New(Nothing, 0)
        End Sub

        Private Sub New(remoteName As String, level As Integer)
            mRemoteName = remoteName
            mLevel = level
        End Sub

        ''' <summary>Networks under the root, the workgroup under a network, this computer under the workgroup.</summary>
        Public ReadOnly Property Children As List(Of NetResource)
            Get
                If mChildren Is Nothing Then
                    mChildren = NetNeighbourhood.Children(mLevel).Select(Function(name) New NetResource(name, mLevel + 1)).ToList()
                End If
                Return mChildren
            End Get
        End Property

        ''' <summary>The name after the last backslash (\\host gives host); Nothing for the root.</summary>
        Public ReadOnly Property ShortName As String
            Get
                If mRemoteName Is Nothing Then Return Nothing
                Return mRemoteName.Substring(mRemoteName.LastIndexOf("\"c) + 1)
            End Get
        End Property

    End Class

End Namespace
