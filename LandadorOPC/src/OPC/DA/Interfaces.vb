Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

' COM interfaces, structures and enums of the OPC Data Access 2.05a / 3.0 specification, declared
' with the members the library calls (vtable order kept up to the last member used).
Namespace OPC.DA

#Region "Enums"
    ''' <summary>
    ''' Values start at 1, so a zero state from a status read has no name in this enum.
    ''' </summary>
    Public Enum OPC_SERVER_STATUS
        RUNNING = 1
        FAILED = 2
        NOCONFIG = 3
        SUSPENDED = 4
        TEST = 5
        COMM_FAULT = 6
    End Enum

    ''' <summary>
    ''' CACHE reads the server's cached value and DEVICE asks the server to read the device;
    ''' IOPCSyncIO.Read and IOPCAsyncIO2.Refresh2 take it.
    ''' </summary>
    Public Enum OPC_DATA_SOURCE
        CACHE = 1
        DEVICE = 2
    End Enum

    ''' <summary>
    ''' Returned by QueryOrganization; only a hierarchical space has branches to move through with
    ''' ChangeBrowsePosition.
    ''' </summary>
    Public Enum OPC_NAMESPACE_TYPE
        HIERARCHIAL = 1
        FLAT = 2
    End Enum

    ''' <summary>
    ''' The direction argument of ChangeBrowsePosition: UP and DOWN move one level, TO jumps to the
    ''' path in szString.
    ''' </summary>
    Public Enum OPC_BROWSE_DIRECTION
        UP = 1
        DOWN = 2
        [TO] = 3
    End Enum

    ''' <summary>
    ''' The filter argument of BrowseOPCItemIDs, choosing whether branches or leaves at the current
    ''' position are listed.
    ''' </summary>
    Public Enum OPC_BROWSE_TYPE
        BRANCH = 1
        LEAF = 2
        FLAT = 3
    End Enum

    ''' <summary>
    ''' The plain names are the resource keys (OPC_ACCESS_RIGHTS_name); the OPC_ names are aliases
    ''' declared after them, so a value's name is the plain one.
    ''' </summary>
    Public Enum OPC_ACCESS_RIGHTS
        UNKNOWN = 0
        READABLE = 1
        WRITEABLE = 2
        ''' <summary>
        ''' OPC_WRITEABLE shares the value 2 with WRITEABLE, so Enum.Parse of either name gives the
        ''' same value.
        ''' </summary>
        OPC_WRITEABLE = 2
        ''' <summary>
        ''' 3 is READABLE Or WRITEABLE, so testing bit 1 or bit 2 on it succeeds for both.
        ''' </summary>
        READWRITEABLE = 3
        OPC_READWRITEABLE = 3
    End Enum

    ''' <summary>
    ''' Quality bits 7-6. The names the resource keys use (QUALITY_*) are the ones a value's
    ''' ToString gives; the other names are aliases, placed so that this holds.
    ''' </summary>
    Public Enum OPC_QUALITY_MASTER As Short
        OPC_QUALITY_BAD = &H0S
        QUALITY_BAD = &H0S
        QUALITY_UNCERTAIN = &H40S
        OPC_QUALITY_UNCERTAIN = &H40S
        ''' <summary>
        ''' &amp;H80 sets bit 7 and clears bit 6, the one combination of the two master bits with no
        ''' QUALITY_ name.
        ''' </summary>
        ERROR_QUALITY_VALUE = &H80S
        OPC_QUALITY_GOOD = &HC0S
        QUALITY_GOOD = &HC0S
        ''' <summary>
        ''' The mask has the same value as GOOD, so a quality And &amp;HC0 keeps bits 7-6: for
        ''' example &amp;HD8 And &amp;HC0 = &amp;HC0, which is good.
        ''' </summary>
        OPC_QUALITY_MASK = &HC0S
        QUALITY_MASTER_MASK = &HC0S
    End Enum

    ''' <summary>
    ''' Quality bits 7-2 (master and substatus) that have a substatus text.
    ''' </summary>
    Public Enum OPC_QUALITY_STATUS As Short
        ''' <summary>
        ''' Values keep the master bits, so a quality And &amp;HFC is compared directly: &amp;H04 is
        ''' bad (bits 7-6 zero) with substatus 1 in bits 5-2.
        ''' </summary>
        CONFIG_ERROR = &H4S
        NOT_CONNECTED = &H8S
        DEVICE_FAILURE = &HCS
        SENSOR_FAILURE = &H10S
        LAST_KNOWN = &H14S
        COMM_FAILURE = &H18S
        OUT_OF_SERVICE = &H1CS
        WAITING_INITIAL_DATA = &H20S
        ''' <summary>
        ''' &amp;H44 is uncertain (&amp;H40) plus substatus 1 (&amp;H04).
        ''' </summary>
        LAST_USABLE = &H44S
        SENSOR_NOT_ACCURATE = &H50S
        EGU_EXCEEDED = &H54S
        SUB_NORMAL = &H58S
        ''' <summary>
        ''' &amp;HD8 is good (&amp;HC0) plus &amp;H18, which is substatus 6 shifted left by 2.
        ''' </summary>
        LOCAL_OVERRIDE = &HD8S
    End Enum

    ''' <summary>
    ''' Quality bits 1-0.
    ''' </summary>
    Public Enum OPC_QUALITY_LIMIT As Short
        ''' <summary>
        ''' A quality And 3 gives the limit; for example &amp;H56 And 3 = 2 (LIMIT_HIGH), while
        ''' &amp;H56 And &amp;HFC = &amp;H54 (EGU_EXCEEDED).
        ''' </summary>
        NOT_LIMITED = &H0S
        LIMIT_LOW = &H1S
        LIMIT_HIGH = &H2S
        LIMIT_CONST = &H3S
    End Enum
#End Region

#Region "Structures"
    ''' <summary>
    ''' OPCSERVERSTATUS. A formatted class, filled with PtrToStructure(ptr, object); FILETIMEs are
    ''' read as Long. Natural alignment gives the native layout of the running process.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Class SERVER_STATUS_32
        ''' <summary>
        ''' The three FILETIMEs occupy offsets 0, 8 and 16; each Long counts 100-nanosecond ticks
        ''' since 1601 UTC, and DateTime.FromFileTimeUtc converts it.
        ''' </summary>
        Public ftStartTime As Long
        Public ftCurrentTime As Long
        Public ftLastUpdateTime As Long
        ''' <summary>
        ''' A four-byte enum at offset 24, followed by the group count at 28 and the bandwidth at
        ''' 32.
        ''' </summary>
        Public eServerState As OPC_SERVER_STATUS
        Public dwGroupCount As Integer
        Public dwBandWidth As Integer
        ''' <summary>
        ''' Four 16-bit fields at 36, 38, 40 and 42 end at 44, where the vendor string pointer
        ''' starts in a 32-bit process.
        ''' </summary>
        Public wMajorVersion As Short
        Public wMinorVersion As Short
        Public wBuildNumber As Short
        Public wReserved As Short
        ''' <summary>
        ''' On PtrToStructure, the marshaler reads the native wide string at this pointer into a
        ''' .NET String.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public szVendorInfo As String
    End Class

    ''' <summary>
    ''' OPCSERVERSTATUS in a 64-bit process: the same fields, szVendorInfo then starts at 48.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Class SERVER_STATUS_64
        Inherits SERVER_STATUS_32
    End Class

    ''' <summary>
    ''' OPCITEMDEF (28 bytes in a 32-bit process).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure OPC_ITEM_DEF_32
        ''' <summary>
        ''' In a 32-bit process the offsets are 0 and 4 for the strings, 8 for bActive, 12, 16, 20
        ''' for pBlob, and 24 and 26 for the shorts. Marshal.StructureToPtr allocates native copies
        ''' of both strings, which Marshal.DestroyStructure frees.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public szAccessPath As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szItemID As String
        ''' <summary>
        ''' UnmanagedType.Bool makes this a four-byte Win32 BOOL, not a one-byte value.
        ''' </summary>
        <MarshalAs(UnmanagedType.Bool)> Public bActive As Boolean
        Public hClient As Integer
        Public dwBlobSize As Integer
        Public pBlob As IntPtr
        Public vtRequestedDataType As Short
        Public wReserved As Short
    End Structure

    ''' <summary>
    ''' OPCITEMDEF (48 bytes in a 64-bit process: pointers 8-aligned).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure OPC_ITEM_DEF_64
        ''' <summary>
        ''' In a 64-bit process the strings sit at 0 and 8, bActive at 16, hClient at 20, dwBlobSize
        ''' at 24, and pBlob is padded from 28 to 32.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public szAccessPath As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szItemID As String
        <MarshalAs(UnmanagedType.Bool)> Public bActive As Boolean
        Public hClient As Integer
        Public dwBlobSize As Integer
        Public pBlob As IntPtr
        ''' <summary>
        ''' The two shorts at 40 and 42 end at 44, and trailing padding to pointer alignment gives
        ''' 48.
        ''' </summary>
        Public vtRequestedDataType As Short
        Public wReserved As Short
    End Structure

    ''' <summary>
    ''' OPCITEMRESULT: hServer 0, vtCanonicalDataType 4, dwAccessRights 8, dwBlobSize 12, pBlob 16.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure OPC_ITEM_RESULT
        ''' <summary>
        ''' Natural alignment puts pBlob at 16 in both process sizes, so an element is 20 bytes in a
        ''' 32-bit process and 24 in a 64-bit one. Arrays of results must be stepped with
        ''' Marshal.SizeOf.
        ''' </summary>
        Public hServer As Integer
        Public vtCanonicalDataType As Short
        Public wReserved As Short
        ''' <summary>
        ''' A four-byte enum field, so a raw 3 reads as READWRITEABLE.
        ''' </summary>
        Public dwAccessRights As OPC_ACCESS_RIGHTS
        Public dwBlobSize As Integer
        Public pBlob As IntPtr
    End Structure
#End Region

#Region "Interfaces"
    ''' <summary>
    ''' Shutdown callback as the DA server object implements it (the events are its own).
    ''' </summary>
    <ComImport, Guid("F31DFDE1-07B6-11d2-B2D8-0060083BA1FB"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCShutdown
        ''' <summary>
        ''' The reason text arrives as a marshaled wide string.
        ''' </summary>
        Sub ShutdownRequest(<MarshalAs(UnmanagedType.LPWStr)> szReason As String)
    End Interface

    ''' <summary>
    ''' With InterfaceIsIUnknown, members take vtable slots after the three IUnknown ones in
    ''' declaration order, so inserting or reordering a member shifts every later call. Members
    ''' without PreserveSig throw a COMException on a failing HRESULT.
    ''' </summary>
    <ComImport, Guid("39c13a4d-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCServer
        ''' <summary>
        ''' The time bias and deadband are pointers so IntPtr.Zero can be passed for either. The
        ''' group interface comes back as riid asks: IidParameterIndex 9 counts from szName at 0 to
        ''' riid at 9.
        ''' </summary>
        Sub AddGroup(<MarshalAs(UnmanagedType.LPWStr)> szName As String, <MarshalAs(UnmanagedType.Bool)> bActive As Boolean,
                     dwRequestedUpdateRate As Integer, hClientGroup As Integer, pTimeBias As IntPtr, pPercentDeadband As IntPtr,
                     dwLCID As Integer, ByRef phServerGroup As Integer, ByRef pRevisedUpdateRate As Integer, ByRef riid As Guid,
                     <MarshalAs(UnmanagedType.IUnknown, IidParameterIndex:=9)> ByRef ppUnk As Object)
        ''' <summary>
        ''' The ByRef LPWStr is copied into a String, and the marshaler frees the native buffer.
        ''' </summary>
        Sub GetErrorString(dwError As Integer, dwLocale As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByRef ppString As String)
        ''' <summary>
        ''' IidParameterIndex 1 points at riid, the second parameter.
        ''' </summary>
        Sub GetGroupByName(<MarshalAs(UnmanagedType.LPWStr)> szName As String, ByRef riid As Guid,
                           <MarshalAs(UnmanagedType.IUnknown, IidParameterIndex:=1)> ByRef ppUnk As Object)
        ''' <summary>Returns the HRESULT; ppServerStatus receives a CoTaskMem OPCSERVERSTATUS.</summary>
        <PreserveSig>
        Function GetStatus(ByRef ppServerStatus As IntPtr) As Integer
        ''' <summary>
        ''' bForce is marshaled as a four-byte BOOL.
        ''' </summary>
        Sub RemoveGroup(hServerGroup As Integer, <MarshalAs(UnmanagedType.Bool)> bForce As Boolean)
    End Interface

    <ComImport, Guid("39c13a72-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCItemProperties
        ''' <summary>
        ''' Three callee-allocated arrays of pdwCount entries come back: property IDs, string
        ''' pointers and two-byte VARTYPEs. The caller reads them with Marshal and frees each array
        ''' and each description with CoTaskMemFree.
        ''' </summary>
        Sub QueryAvailableProperties(<MarshalAs(UnmanagedType.LPWStr)> szItemID As String, ByRef pdwCount As Integer,
                                     ByRef ppPropertyIDs As IntPtr, ByRef ppDescriptions As IntPtr, ByRef ppvtDataTypes As IntPtr)
        ''' <summary>
        ''' SizeParamIndex 1 takes the array length from dwCount. ppvData holds dwCount VARIANTs (16
        ''' bytes each in 32-bit, 24 in 64-bit) for Marshal.GetObjectForNativeVariant, and ppErrors
        ''' holds dwCount HRESULTs.
        ''' </summary>
        Sub GetItemProperties(<MarshalAs(UnmanagedType.LPWStr)> szItemID As String, dwCount As Integer,
                              <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> pdwPropertyIDs As Integer(),
                              ByRef ppvData As IntPtr, ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' ppszNewItemIDs is an array of dwCount string pointers, with each entry matched by index
        ''' to pdwPropertyIDs and ppErrors.
        ''' </summary>
        Sub LookupItemIDs(<MarshalAs(UnmanagedType.LPWStr)> szItemID As String, dwCount As Integer,
                          <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> pdwPropertyIDs As Integer(),
                          ByRef ppszNewItemIDs As IntPtr, ByRef ppErrors As IntPtr)
    End Interface

    <ComImport, Guid("39c13a4f-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCBrowseServerAddressSpace
        ''' <summary>
        ''' Returns HIERARCHIAL or FLAT through the ByRef argument.
        ''' </summary>
        Sub QueryOrganization(ByRef pNameSpaceType As OPC_NAMESPACE_TYPE)
        Sub ChangeBrowsePosition(dwBrowseDirection As OPC_BROWSE_DIRECTION, <MarshalAs(UnmanagedType.LPWStr)> szString As String)
        ''' <summary>
        ''' Lists names at the current browse position, so ChangeBrowsePosition must run first to
        ''' list another branch. The result uses the ComTypes IEnumString.
        ''' </summary>
        Sub BrowseOPCItemIDs(dwBrowseFilterType As OPC_BROWSE_TYPE, <MarshalAs(UnmanagedType.LPWStr)> szFilterCriteria As String,
                             vtDataTypeFilter As Short, dwAccessRightsFilter As Integer, ByRef ppIEnumString As IEnumString)
        ''' <summary>
        ''' Turns a name from BrowseOPCItemIDs into a full item ID, relative to the same current
        ''' position.
        ''' </summary>
        Sub GetItemID(<MarshalAs(UnmanagedType.LPWStr)> szItemDataID As String, <MarshalAs(UnmanagedType.LPWStr)> ByRef szItemID As String)
    End Interface

    <ComImport, Guid("39c13a50-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCGroupStateMgt
        ''' <summary>
        ''' All eight attributes come back through ByRef arguments; the name is copied from a native
        ''' wide string.
        ''' </summary>
        Sub GetState(ByRef pUpdateRate As Integer, <MarshalAs(UnmanagedType.Bool)> ByRef pActive As Boolean,
                     <MarshalAs(UnmanagedType.LPWStr)> ByRef ppName As String, ByRef pTimeBias As Integer,
                     ByRef pPercentDeadband As Single, ByRef pLCID As Integer, ByRef phClientGroup As Integer,
                     ByRef phServerGroup As Integer)
        ''' <summary>Each pointer argument may be IntPtr.Zero to leave that attribute unchanged.</summary>
        Sub SetState(pRequestedUpdateRate As IntPtr, ByRef pRevisedUpdateRate As Integer, pActive As IntPtr,
                     pTimeBias As IntPtr, pPercentDeadband As IntPtr, pLCID As IntPtr, phClientGroup As IntPtr)
        ''' <summary>
        ''' The name is passed as a native wide string.
        ''' </summary>
        Sub SetName(<MarshalAs(UnmanagedType.LPWStr)> szName As String)
    End Interface

    <ComImport, Guid("39c13a54-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCItemMgt
        ''' <summary>pItemArray points to dwCount OPCITEMDEF; results and errors come back as CoTaskMem arrays.</summary>
        Sub AddItems(dwCount As Integer, pItemArray As IntPtr, ByRef ppAddResults As IntPtr, ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' Takes the same OPCITEMDEF input as AddItems but only checks it; bBlobUpdate is a
        ''' four-byte BOOL.
        ''' </summary>
        Sub ValidateItems(dwCount As Integer, pItemArray As IntPtr, <MarshalAs(UnmanagedType.Bool)> bBlobUpdate As Boolean,
                          ByRef ppValidationResults As IntPtr, ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' phServer holds the hServer values from OPC_ITEM_RESULT, not client handles, and
        ''' SizeParamIndex 0 sizes it from dwCount.
        ''' </summary>
        Sub RemoveItems(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(), ByRef ppErrors As IntPtr)
        Sub SetActiveState(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(),
                           <MarshalAs(UnmanagedType.Bool)> bActive As Boolean, ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' Both arrays are sized by dwCount, and entry i of phClient becomes the client handle of
        ''' server handle i.
        ''' </summary>
        Sub SetClientHandles(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(),
                             <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phClient As Integer(), ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' One VARTYPE per server handle, in the same order.
        ''' </summary>
        Sub SetDatatypes(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> pRequestedDatatypes As Short(), ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' IidParameterIndex 0 makes riid choose the interface returned in ppUnk.
        ''' </summary>
        Sub CreateEnumerator(ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown, IidParameterIndex:=0)> ByRef ppUnk As Object)
    End Interface

    <ComImport, Guid("39c13a55-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IEnumOPCItemAttributes
        ''' <summary>
        ''' ppItemArray receives a callee-allocated array of pceltFetched records, which may be
        ''' fewer than celt.
        ''' </summary>
        Sub [Next](celt As Integer, ByRef ppItemArray As IntPtr, ByRef pceltFetched As Integer)
        Sub Skip(celt As Integer)
        Sub Reset()
        Sub Clone(ByRef ppEnumItemAttributes As IEnumOPCItemAttributes)
    End Interface

    <ComImport, Guid("39c13a52-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCSyncIO
        ''' <summary>ppItemValues receives dwCount OPCITEMSTATE (16 + VARIANT bytes each).</summary>
        Sub Read(dwSource As OPC_DATA_SOURCE, dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> phServer As Integer(),
                 ByRef ppItemValues As IntPtr, ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' Each element of the Object array is marshaled as a VARIANT, so the boxed .NET type picks
        ''' the VARTYPE: Integer gives VT_I4 and Double gives VT_R8.
        ''' </summary>
        Sub Write(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(),
                  <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> pItemValues As Object(), ByRef ppErrors As IntPtr)
    End Interface

    <ComImport, Guid("39c13a71-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCAsyncIO2
        ''' <summary>
        ''' dwTransactionID comes back as dwTransid in OnReadComplete, and pdwCancelID is the value
        ''' Cancel2 takes.
        ''' </summary>
        Sub Read(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(),
                 dwTransactionID As Integer, ByRef pdwCancelID As Integer, ByRef ppErrors As IntPtr)
        Sub Write(dwCount As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> phServer As Integer(),
                  <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> pItemValues As Object(),
                  dwTransactionID As Integer, ByRef pdwCancelID As Integer, ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' Refreshes every active item of the group, with results delivered through OnDataChange
        ''' carrying the transaction ID.
        ''' </summary>
        Sub Refresh2(dwSource As OPC_DATA_SOURCE, dwTransactionID As Integer, ByRef pdwCancelID As Integer)
        ''' <summary>
        ''' Completion is reported through OnCancelComplete.
        ''' </summary>
        Sub Cancel2(dwCancelID As Integer)
        Sub SetEnable(<MarshalAs(UnmanagedType.Bool)> bEnable As Boolean)
        ''' <summary>
        ''' pbEnable returns as a four-byte BOOL.
        ''' </summary>
        Sub GetEnable(<MarshalAs(UnmanagedType.Bool)> ByRef pbEnable As Boolean)
    End Interface

    ''' <summary>
    ''' Callback the group object calls through its connection point (OPCGroup implements it).
    ''' </summary>
    <ComImport, Guid("39c13a70-011e-11d0-9675-0020afd8adb3"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCDataCallback
        ''' <summary>
        ''' SizeParamIndex 4 sizes all five arrays from dwCount, and index i of each describes the
        ''' same item. phClientItems holds the hClient values given in OPCITEMDEF, qualities decode
        ''' with the enums above, and timestamps are FILETIME ticks.
        ''' </summary>
        Sub OnDataChange(dwTransid As Integer, hGroup As Integer, hrMasterquality As Integer, hrMastererror As Integer, dwCount As Integer,
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> phClientItems As Integer(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pvValues As Object(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pwQualities As Short(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pftTimeStamps As Long(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pErrors As Integer())
        ''' <summary>
        ''' Same layout as OnDataChange; dwTransid matches the ID passed to IOPCAsyncIO2.Read.
        ''' </summary>
        Sub OnReadComplete(dwTransid As Integer, hGroup As Integer, hrMasterquality As Integer, hrMastererror As Integer, dwCount As Integer,
                           <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> phClientItems As Integer(),
                           <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pvValues As Object(),
                           <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pwQualities As Short(),
                           <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pftTimeStamps As Long(),
                           <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pErrors As Integer())
        ''' <summary>
        ''' There is no master quality argument, so dwCount is parameter 3, and SizeParamIndex 3
        ''' sizes both arrays from it.
        ''' </summary>
        Sub OnWriteComplete(dwTransid As Integer, hGroup As Integer, hrMastererr As Integer, dwCount As Integer,
                            <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=3)> pClienthandles As Integer(),
                            <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=3)> pErrors As Integer())
        ''' <summary>
        ''' dwTransid identifies which request the cancel applied to.
        ''' </summary>
        Sub OnCancelComplete(dwTransid As Integer, hGroup As Integer)
    End Interface
#End Region

End Namespace
