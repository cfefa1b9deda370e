' Stand-in for the Windows network neighbourhood (mpr.dll WNetOpenEnum/WNetEnumResource), which 005's
' Landador.Network.NetResource enumerates and which does not exist here. It answers for this machine only:
' the root holds one network when the machine belongs to a workgroup (Samba's "workgroup =" setting) or a
' DNS domain, that network holds the workgroup, and the workgroup holds this computer. With neither, the
' root has no children.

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
                    mChildren = New List(Of NetResource)
                    Dim workgroup As String = workgroupName()
                    If workgroup IsNot Nothing Then
                        Select Case mLevel
                            Case 0 : mChildren.Add(New NetResource("Network", 1))
                            Case 1 : mChildren.Add(New NetResource(workgroup, 2))
                            Case 2 : mChildren.Add(New NetResource("\\" & Net.Dns.GetHostName(), 3))
                        End Select
                    End If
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

        ''' <summary>The Samba workgroup of this machine, else its DNS domain; Nothing when it has neither.</summary>
        Private Shared Function workgroupName() As String
            Try
                Const smbConf As String = "/etc/samba/smb.conf"
                If IO.File.Exists(smbConf) Then
                    For Each line As String In IO.File.ReadAllLines(smbConf)
                        Dim l As String = line.Trim()
                        If l.StartsWith("workgroup", StringComparison.OrdinalIgnoreCase) AndAlso l.Contains("=") Then
                            Dim name As String = l.Substring(l.IndexOf("="c) + 1).Trim()
                            If name.Length > 0 Then Return name
                        End If
                    Next
                End If
                Dim domain As String = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
                If Not String.IsNullOrWhiteSpace(domain) AndAlso domain <> "(none)" Then Return domain
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

    End Class

End Namespace
