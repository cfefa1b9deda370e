Namespace OPC.Common

    ''' <summary>
    ''' Asks the server list object ("OPC.ServerList") of a node for the installed OPC servers.
    ''' An empty node means the local machine.
    ''' </summary>
    Public NotInheritable Class OPCServerBrowser

        ''' <summary>
        ''' The object created from this ProgID answers for the machine it is created on, so every
        ''' call below enumerates or resolves on that node.
        ''' </summary>
        Private Const ServerListProgID As String = "OPC.ServerList"

        ''' <summary>
        ''' Private, so the class cannot be instantiated and is used only through its shared
        ''' members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Component category of each server type (OPC DA 1.0/2.0/3.0 and OPC AE 1.0).
        ''' </summary>
        Private Shared Function getCategory(type As ServerType) As Guid
            ' The GUID chosen here is the single required category passed to
            ' EnumClassesOfCategories in GetOPCServers.
            Select Case type
                Case ServerType.Data_Access_1_0
                    Return New Guid("63D5F430-CFE4-11d1-B2C8-0060083BA1FB")
                Case ServerType.Data_Access_2_0
                    Return New Guid("63D5F432-CFE4-11d1-B2C8-0060083BA1FB")
                Case ServerType.Data_Access_3_0
                    Return New Guid("CC603642-66D7-48f1-B69A-B625E73652D7")
                ' Alarm_Condition and any other ServerType value not matched above end up here.
                Case Else
                    Return New Guid("58E13251-AC87-11d1-84D5-00608CB8A7E9")
            End Select
        End Function

        Private Shared Function getServerList(node As String) As IOPCServerList2
            ' A null or empty node creates the list object locally; otherwise the two-argument
            ' CreateObject asks DCOM to create it on the named machine.
            If String.IsNullOrEmpty(node) Then
                Return CType(CreateObject(ServerListProgID), IOPCServerList2)
            Else
                Return CType(CreateObject(ServerListProgID, node), IOPCServerList2)
            End If
        End Function

        ''' <summary>
        ''' A new list object is created for each call and released in Finally, so a failing
        ''' CLSIDFromProgID does not leave it held.
        ''' </summary>
        Public Shared Function GetCLSIDFromProgID(progID As String, node As String) As Guid
            Dim list As IOPCServerList2 = getServerList(node)
            Try
                Dim clsid As Guid
                list.CLSIDFromProgID(progID, clsid)
                Return clsid
            Finally
                ReleaseServer(list)
            End Try
        End Function

        ''' <summary>
        ''' Servers of one type installed on the node, with ProgID, description and CLSID.
        ''' </summary>
        Public Shared Function GetOPCServers(node As String, type As ServerType) As List(Of OPCServerName)
            Dim servers As New List(Of OPCServerName)
            Dim list As IOPCServerList2 = getServerList(node)
            Dim enumerator As IOPCEnumGUID = Nothing
            Try
                ' The arguments are one required category, no excluded categories (an empty
                ' array), and the enumerator returned through the last argument.
                list.EnumClassesOfCategories(1, New Guid() {getCategory(type)}, 0, New Guid() {}, enumerator)
                ' A buffer of one CLSID, so each Next call fetches a single class.
                Dim clsids(0) As Guid
                Dim fetched As Integer
                ' The loop ends on the first non-zero HRESULT, such as S_FALSE at the end of the
                ' enumeration, or when a call fetches nothing.
                Do While enumerator.Next(1, clsids, fetched) = 0 AndAlso fetched = 1
                    Dim progID As String = Nothing, userType As String = Nothing, verIndProgID As String = Nothing
                    list.GetClassDetails(clsids(0), progID, userType, verIndProgID)
                    ' The ProgID and user type become the entry's name and description, and the
                    ' node field is left empty.
                    servers.Add(New OPCServerName(progID, userType, clsids(0), String.Empty))
                Loop
            Finally
                ' Both objects are released in Finally, enumerator before list, so a failing
                ' GetClassDetails still releases them.
                ReleaseServer(enumerator)
                ReleaseServer(list)
            End Try
            ' When the category has no registered classes, the list is empty rather than Nothing.
            Return servers
        End Function

    End Class

End Namespace
