' Stand-in for the OPC server list COM object "OPC.ServerList" (OpcEnum) that an OPC DA/AE client asks for the
' servers installed on a machine: here the OPC DA and OPC AE server stand-ins of this assembly, each under the
' component category it implements.
Imports System.Runtime.InteropServices
Imports Landador.OPC.Common

Namespace OpcServers

    <ComVisible(True), Guid("13486D51-4821-11D2-A494-3CB306C10000"), ProgId("OPC.ServerList"), ClassInterface(ClassInterfaceType.None)>
    Public Class ServerList
        Implements IOPCServerList2

        Private Shared ReadOnly CATID_OPCDAServer20 As New Guid("63D5F432-CFE4-11d1-B2C8-0060083BA1FB")
        Private Shared ReadOnly CATID_OPCEventServer10 As New Guid("58E13251-AC87-11d1-84D5-00608CB8A7E9")

        ''' <summary>The registered servers: class, implemented category, description (user type).</summary>
        Private Shared ReadOnly sServers As Tuple(Of Type, Guid, String)() = {
            Tuple.Create(GetType(SimulationDA), CATID_OPCDAServer20, "Landador Simulation OPC DA Server"),
            Tuple.Create(GetType(SimulationAE), CATID_OPCEventServer10, "Landador Simulation OPC AE Server")}

        Private Shared Function progIDOf(t As Type) As String
            Return DirectCast(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute).Value
        End Function

        ''' <summary>The ProgID without its trailing version number.</summary>
        Private Shared Function versionIndependent(progID As String) As String
            Dim dot As Integer = progID.LastIndexOf("."c)
            Return If(dot > 0 AndAlso IsNumeric(progID.Substring(dot + 1)), progID.Substring(0, dot), progID)
        End Function

        ''' <summary>Classes that implement every one of the asked categories.</summary>
        Public Sub EnumClassesOfCategories(cImplemented As Integer, rgcatidImpl() As Guid, cRequired As Integer, rgcatidReq() As Guid, ByRef ppenumClsid As IOPCEnumGUID) Implements IOPCServerList2.EnumClassesOfCategories
            Dim asked As Guid() = rgcatidImpl.Take(cImplemented).ToArray
            ' The cRequired and rgcatidReq arguments are ignored in this stub, unlike the
            ' component-category enumeration, which also leaves out classes that require
            ' categories not named in rgcatidReq.
            ppenumClsid = New EnumGUID(sServers.Where(Function(s) asked.All(Function(c) c = s.Item2)).Select(Function(s) s.Item1.GUID).ToArray)
        End Sub

        Public Sub GetClassDetails(ByRef clsid As Guid, ByRef ppszProgID As String, ByRef ppszUserType As String, ByRef ppszVerIndProgID As String) Implements IOPCServerList2.GetClassDetails
            Dim id As Guid = clsid
            Dim server = sServers.FirstOrDefault(Function(s) s.Item1.GUID = id)
            If server Is Nothing Then Fail(&H80040154) ' REGDB_E_CLASSNOTREG
            ppszProgID = progIDOf(server.Item1)
            ppszUserType = server.Item3
            ppszVerIndProgID = versionIndependent(ppszProgID)
        End Sub

        Public Sub CLSIDFromProgID(szProgId As String, ByRef clsid As Guid) Implements IOPCServerList2.CLSIDFromProgID
            Dim server = sServers.FirstOrDefault(Function(s) String.Equals(progIDOf(s.Item1), szProgId, StringComparison.OrdinalIgnoreCase) OrElse
                                                           String.Equals(versionIndependent(progIDOf(s.Item1)), szProgId, StringComparison.OrdinalIgnoreCase))
            If server Is Nothing Then Fail(&H800401F3) ' CO_E_CLASSSTRING
            clsid = server.Item1.GUID
        End Sub

    End Class

    ''' <summary>IOPCEnumGUID over a snapshot of CLSIDs.</summary>
    Friend Class EnumGUID
        Implements IOPCEnumGUID

        Private ReadOnly mGuids As Guid()
        Private mPos As Integer

        Friend Sub New(guids As Guid())
            mGuids = guids
        End Sub

        Public Function [Next](celt As Integer, rgelt() As Guid, ByRef pceltFetched As Integer) As Integer Implements IOPCEnumGUID.Next
            pceltFetched = 0
            Do While pceltFetched < celt AndAlso mPos < mGuids.Length
                rgelt(pceltFetched) = mGuids(mPos)
                pceltFetched += 1
                mPos += 1
            Loop
            Return If(pceltFetched = celt, 0, 1)
        End Function

        ''' <summary>
        ''' Skip, Reset and Clone throw NotImplementedException, which a COM caller receives as
        ''' E_NOTIMPL. A standard GUID enumerator supports all three, so here a caller can only read
        ''' forward once with Next.
        ''' </summary>
        Public Sub Skip(celt As Integer) Implements IOPCEnumGUID.Skip
            Throw New NotImplementedException
        End Sub

        Public Sub Reset() Implements IOPCEnumGUID.Reset
            Throw New NotImplementedException
        End Sub

        Public Sub Clone(ByRef ppenum As IOPCEnumGUID) Implements IOPCEnumGUID.Clone
            Throw New NotImplementedException
        End Sub

    End Class

End Namespace
