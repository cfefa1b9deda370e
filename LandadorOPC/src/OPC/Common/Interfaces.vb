Imports System.Runtime.InteropServices

' COM interfaces of the OPC Common 1.10 specification, with the members the library calls.
Namespace OPC.Common

    ''' <summary>
    ''' Shutdown callback a server calls through its connection point. The events are the
    ''' client-side notifications the implementing server objects raise; they follow the COM
    ''' method in the interface.
    ''' </summary>
    <ComImport, Guid("F31DFDE1-07B6-11d2-B2D8-0060083BA1FB"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCShutdown
        Sub ShutdownRequest(<MarshalAs(UnmanagedType.LPWStr)> szReason As String)
        Event ShutdownRequested As ShutdownRequestEventHandler
        Event ConnectedChanged As ConnectedChangedEventHandler
    End Interface

    <ComImport, Guid("F31DFDE2-07B6-11d2-B2D8-0060083BA1FB"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCCommon
        Sub SetLocaleID(dwLcid As Integer)
        Sub GetLocaleID(ByRef pdwLcid As Integer)
        ''' <summary>pdwLcid receives a CoTaskMem array of pdwCount locale IDs, freed by the caller.</summary>
        Sub QueryAvailableLocaleIDs(ByRef pdwCount As Integer, ByRef pdwLcid As IntPtr)
        Sub GetErrorString(dwError As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByRef ppString As String)
        Sub SetClientName(<MarshalAs(UnmanagedType.LPWStr)> szName As String)
    End Interface

    ''' <summary>
    ''' Server browser object "OPC.ServerList": lists the servers of a component category and
    ''' resolves ProgIDs.
    ''' </summary>
    <ComImport, Guid("9DD0B56C-AD9E-43EE-8305-487F3188BF7A"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCServerList2
        Sub EnumClassesOfCategories(cImplemented As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> rgcatidImpl As Guid(),
                                    cRequired As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=2)> rgcatidReq As Guid(),
                                    ByRef ppenumClsid As IOPCEnumGUID)
        Sub GetClassDetails(ByRef clsid As Guid, <MarshalAs(UnmanagedType.LPWStr)> ByRef ppszProgID As String,
                            <MarshalAs(UnmanagedType.LPWStr)> ByRef ppszUserType As String,
                            <MarshalAs(UnmanagedType.LPWStr)> ByRef ppszVerIndProgID As String)
        Sub CLSIDFromProgID(<MarshalAs(UnmanagedType.LPWStr)> szProgId As String, ByRef clsid As Guid)
    End Interface

    <ComImport, Guid("55C382C8-21C7-4E88-96C1-BECFB1E3F483"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCEnumGUID
        ''' <summary>Returns 0 when celt GUIDs were fetched, 1 (S_FALSE) when fewer.</summary>
        <PreserveSig>
        Function [Next](celt As Integer, <Out, MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> rgelt As Guid(), ByRef pceltFetched As Integer) As Integer
        Sub Skip(celt As Integer)
        Sub Reset()
        Sub Clone(ByRef ppenum As IOPCEnumGUID)
    End Interface

End Namespace
