' Stand-in for the Windows network neighbourhood (mpr.dll WNetOpenEnum/WNetEnumResource), which does not
' exist here. It answers for this machine only: the root holds one network when the machine belongs to a
' workgroup (Samba's "workgroup =" setting) or a DNS domain, that network holds the workgroup, and the
' workgroup holds this computer. With neither, the root has no children.

Namespace Network

    Public Module NetNeighbourhood

        ''' <summary>
        ''' The remote names under a resource at a depth: 0 the root, 1 a network, 2 the workgroup; a
        ''' computer (3) has none.
        ''' </summary>
        Public Function Children(level As Integer) As String()
            Dim workgroup As String = workgroupName()
            If workgroup IsNot Nothing Then
                Select Case level
                    Case 0 : Return {"Network"}
                    Case 1 : Return {workgroup}
                    Case 2 : Return {"\\" & Net.Dns.GetHostName()}
                End Select
            End If
            Return New String() {}
        End Function

        ''' <summary>The Samba workgroup of this machine, else its DNS domain; Nothing when it has neither.</summary>
        Private Function workgroupName() As String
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

    End Module

End Namespace
