Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

' COM interfaces, structures and enums of the OPC Alarms and Events 1.10 specification, declared
' with the members the library calls (vtable order kept up to the last member used).
Namespace OPC.AE

#Region "Enums"
    ''' <summary>
    ''' Values start at 1, so a zeroed dwServerState reads as 0 and matches no member; the enum's
    ''' default Integer size matches the 4-byte native field.
    ''' </summary>
    Public Enum OPC_EVENT_SERVER_STATUS
        RUNNING = 1
        FAILED = 2
        NOCONFIG = 3
        SUSPENDED = 4
        TEST = 5
        COMM_FAULT = 6
    End Enum

    Public Enum OPC_BROWSE_TYPE
        AREA = 1
        SOURCE = 2
    End Enum

    ''' <summary>
    ''' [TO] is bracketed because To is a Visual Basic keyword; ChangeBrowsePosition still receives
    ''' 3.
    ''' </summary>
    Public Enum OPC_BROWSE_DIRECTION
        UP = 1
        DOWN = 2
        [TO] = 3
    End Enum

    Public Delegate Sub StatusChangedEventHandler(sender As Object, e As StatusChangedEventArgs)
#End Region

#Region "Structures"
    ''' <summary>
    ''' OPCEVENTSERVERSTATUS, a formatted class filled with PtrToStructure(ptr, object). Natural
    ''' alignment gives the native layout of the running process.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Class SERVER_STATUS_32
        ''' <summary>
        ''' Each FILETIME is held as one 64-bit Long, at offsets 0, 8 and 16; DateTime.FromFileTime
        ''' turns it into a local time.
        ''' </summary>
        Public ftStartTime As Long
        Public ftCurrentTime As Long
        Public ftLastUpdateTime As Long
        ''' <summary>
        ''' The state sits at 24 and the four Shorts at 28 to 35. In a 32-bit process the vendor
        ''' pointer therefore lands at 36 and the structure is 40 bytes; in a 64-bit process it is
        ''' 48 bytes.
        ''' </summary>
        Public dwServerState As OPC_EVENT_SERVER_STATUS
        Public wMajorVersion As Short
        Public wMinorVersion As Short
        Public wBuildNumber As Short
        Public wReserved As Short
        <MarshalAs(UnmanagedType.LPWStr)> Public szVendorInfo As String
    End Class

    ''' <summary>
    ''' OPCEVENTSERVERSTATUS in a 64-bit process: the same fields, szVendorInfo then starts at 40.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Class SERVER_STATUS_64
        Inherits SERVER_STATUS_32
    End Class

    ''' <summary>
    ''' OPCCONDITIONSTATE in a 32-bit process (96 bytes; FILETIMEs 4-aligned).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode, Pack:=4)>
    Public Structure OPC_CONDITION_STATE_32
        ''' <summary>
        ''' In this 32-bit layout the strings are at 4, 8 and 16, wQuality at 20, the FILETIMEs from
        ''' 24 to 48, dwNumSCs at 64 and pErrors at 92, ending at 96.
        ''' </summary>
        Public wState As Short
        Public wReserved1 As Short
        <MarshalAs(UnmanagedType.LPWStr)> Public szActiveSubCondition As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szASCDefinition As String
        Public dwASCSeverity As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public szASCDescription As String
        Public wQuality As Short
        Public wReserved2 As Short
        Public ftLastAckTime As Long
        Public ftSubCondLastActive As Long
        Public ftCondLastActive As Long
        Public ftCondLastInactive As Long
        <MarshalAs(UnmanagedType.LPWStr)> Public szAcknowledgerID As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szComment As String
        ''' <summary>
        ''' dwNumSCs is the length of each of the four subcondition arrays that follow. They stay
        ''' bare pointers and are read by hand with Marshal.ReadIntPtr and ReadInt32.
        ''' </summary>
        Public dwNumSCs As Integer
        Public pszSCNames As IntPtr
        Public pszSCDefinitions As IntPtr
        Public pdwSCSeverities As IntPtr
        Public pszSCDescriptions As IntPtr
        ''' <summary>
        ''' dwNumEventAttrs counts both the VARIANTs behind pEventAttributes and the error codes
        ''' behind pErrors, one of each for every attribute ID passed to GetConditionState.
        ''' </summary>
        Public dwNumEventAttrs As Integer
        Public pEventAttributes As IntPtr
        Public pErrors As IntPtr
    End Structure

    ''' <summary>
    ''' OPCCONDITIONSTATE in a 64-bit process (160 bytes). FILETIMEs stay 4-aligned while pointers
    ''' are 8-aligned, so the padding is spelled out (pad1 to pad5) under Pack 4.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode, Pack:=4)>
    Public Structure OPC_CONDITION_STATE_64
        ''' <summary>
        ''' Each pad keeps the next pointer on an 8-byte offset. pad1 moves szActiveSubCondition
        ''' from 4 to 8, and without pad3 szAcknowledgerID would fall at 76 instead of 80.
        ''' </summary>
        Public wState As Short
        Public wReserved1 As Short
        Private pad1 As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public szActiveSubCondition As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szASCDefinition As String
        Public dwASCSeverity As Integer
        Private pad2 As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public szASCDescription As String
        Public wQuality As Short
        Public wReserved2 As Short
        Public ftLastAckTime As Long
        Public ftSubCondLastActive As Long
        Public ftCondLastActive As Long
        Public ftCondLastInactive As Long
        Private pad3 As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public szAcknowledgerID As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szComment As String
        Public dwNumSCs As Integer
        Private pad4 As Integer
        Public pszSCNames As IntPtr
        Public pszSCDefinitions As IntPtr
        Public pdwSCSeverities As IntPtr
        Public pszSCDescriptions As IntPtr
        Public dwNumEventAttrs As Integer
        ''' <summary>
        ''' pad5 puts pEventAttributes at 144 and pErrors at 152, for 160 bytes in all. Dropping any
        ''' pad shifts every later field, and PtrToStructure then reads wrong values.
        ''' </summary>
        Private pad5 As Integer
        Public pEventAttributes As IntPtr
        Public pErrors As IntPtr
    End Structure

    ''' <summary>
    ''' ONEVENTSTRUCT, one event passed to IOPCEventSink.OnEvent (72 bytes in a 32-bit process, 104
    ''' in a 64-bit one; both FILETIMEs fall on 8-byte offsets). pEventAttributes points to
    ''' dwNumEventAttrs VARIANTs owned by the server.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure ONEVENTSTRUCT
        ''' <summary>
        ''' Default packing puts ftTime, ftActiveTime and szActorID at 8, 48 and 68 in a 32-bit
        ''' process and at 16, 72 and 96 in a 64-bit one. At those offsets the native 4-byte
        ''' FILETIME alignment and the managed 8-byte Long alignment agree, so no Pack or pad fields
        ''' are needed.
        ''' </summary>
        Public wChangeMask As Short
        Public wNewState As Short
        <MarshalAs(UnmanagedType.LPWStr)> Public szSource As String
        Public ftTime As Long
        <MarshalAs(UnmanagedType.LPWStr)> Public szMessage As String
        Public dwEventType As Integer
        Public dwEventCategory As Integer
        Public dwSeverity As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public szConditionName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public szSubconditionName As String
        Public wQuality As Short
        Public wReserved As Short
        ''' <summary>
        ''' Bool marshals the native 4-byte BOOL, and any nonzero value reads as True.
        ''' </summary>
        <MarshalAs(UnmanagedType.Bool)> Public bAckRequired As Boolean
        Public ftActiveTime As Long
        Public dwCookie As Integer
        Public dwNumEventAttrs As Integer
        Public pEventAttributes As IntPtr
        <MarshalAs(UnmanagedType.LPWStr)> Public szActorID As String
    End Structure
#End Region

#Region "Interfaces"
    ''' <summary>
    ''' InterfaceIsIUnknown maps each declaration to the next vtable slot after the three IUnknown
    ''' methods, so reordering or inserting members calls the wrong native method. Members without
    ''' PreserveSig throw COMException for a failed HRESULT.
    ''' </summary>
    <ComImport, Guid("65168851-5783-11D1-84A0-00608CB8A7E9"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCEventServer
        ''' <summary>Returns the HRESULT; ppEventServerStatus receives a CoTaskMem OPCEVENTSERVERSTATUS.</summary>
        <PreserveSig>
        Function GetStatus(ByRef ppEventServerStatus As IntPtr) As Integer
        ''' <summary>
        ''' IidParameterIndex 4 refers to riid, counting parameters from 0, so ppUnk returns the
        ''' interface riid names. The server may change the buffer time and size and reports the
        ''' values it uses in the two revised outputs.
        ''' </summary>
        Sub CreateEventSubscription(<MarshalAs(UnmanagedType.Bool)> bActive As Boolean, dwBufferTime As Integer, dwMaxSize As Integer,
                                    hClientSubscription As Integer, ByRef riid As Guid,
                                    <MarshalAs(UnmanagedType.IUnknown, IidParameterIndex:=4)> ByRef ppUnk As Object,
                                    ByRef pdwRevisedBufferTime As Integer, ByRef pdwRevisedMaxSize As Integer)
        Sub QueryAvailableFilters(ByRef pdwFilterMask As Integer)
        ''' <summary>
        ''' Both outputs are CoTaskMem arrays of pdwCount entries: Int32 IDs and description string
        ''' pointers. By COM rules the caller frees each string and both arrays with
        ''' Marshal.FreeCoTaskMem.
        ''' </summary>
        Sub QueryEventCategories(dwEventType As Integer, ByRef pdwCount As Integer, ByRef ppdwEventCategories As IntPtr,
                                 ByRef ppszEventCategoryDescs As IntPtr)
        ''' <summary>
        ''' QueryConditionNames, QuerySubConditionNames and QuerySourceConditions follow the same
        ''' rule: one CoTaskMem array of pdwCount string pointers, freed by the caller.
        ''' </summary>
        Sub QueryConditionNames(dwEventCategory As Integer, ByRef pdwCount As Integer, ByRef ppszConditionNames As IntPtr)
        Sub QuerySubConditionNames(<MarshalAs(UnmanagedType.LPWStr)> szConditionName As String, ByRef pdwCount As Integer,
                                   ByRef ppszSubConditionNames As IntPtr)
        Sub QuerySourceConditions(<MarshalAs(UnmanagedType.LPWStr)> szSource As String, ByRef pdwCount As Integer,
                                  ByRef ppszConditionNames As IntPtr)
        ''' <summary>
        ''' These are three parallel arrays of pdwCount entries: Int32 IDs, description pointers and
        ''' 2-byte VARTYPEs. The VARTYPEs fit Attribute.DataType as Short and are read with
        ''' Marshal.ReadInt16 at steps of 2.
        ''' </summary>
        Sub QueryEventAttributes(dwEventCategory As Integer, ByRef pdwCount As Integer, ByRef ppdwAttrIDs As IntPtr,
                                 ByRef ppszAttrDescs As IntPtr, ByRef ppvtAttrTypes As IntPtr)
        ''' <summary>
        ''' SizeParamIndex 4 takes the length of pdwAssocAttrIDs from dwCount. The three outputs
        ''' hold one entry per attribute ID, and ppCLSIDs holds 16-byte GUIDs rather than pointers.
        ''' </summary>
        Sub TranslateToItemIDs(<MarshalAs(UnmanagedType.LPWStr)> szSource As String, dwEventCategory As Integer,
                               <MarshalAs(UnmanagedType.LPWStr)> szConditionName As String,
                               <MarshalAs(UnmanagedType.LPWStr)> szSubconditionName As String, dwCount As Integer,
                               <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> pdwAssocAttrIDs As Integer(),
                               ByRef ppszAttrItemIDs As IntPtr, ByRef ppszNodeNames As IntPtr, ByRef ppCLSIDs As IntPtr)
        ''' <summary>ppConditionState receives a CoTaskMem OPCCONDITIONSTATE (it may stay IntPtr.Zero).</summary>
        Sub GetConditionState(<MarshalAs(UnmanagedType.LPWStr)> szSource As String, <MarshalAs(UnmanagedType.LPWStr)> szConditionName As String,
                              dwNumEventAttrs As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=2)> pdwAttributeIDs As Integer(),
                              ByRef ppConditionState As IntPtr)
        ''' <summary>
        ''' In these four calls SizeParamIndex 0 names the count argument; pass the array's Length
        ''' as that count.
        ''' </summary>
        Sub EnableConditionByArea(dwNumAreas As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=0)> pszAreas As String())
        Sub EnableConditionBySource(dwNumSources As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=0)> pszSources As String())
        Sub DisableConditionByArea(dwNumAreas As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=0)> pszAreas As String())
        Sub DisableConditionBySource(dwNumSources As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=0)> pszSources As String())
        ''' <summary>
        ''' All four arrays have dwCount entries. ppErrors returns one HRESULT per entry in a
        ''' CoTaskMem block, so the call can succeed while single entries fail.
        ''' </summary>
        Sub AckCondition(dwCount As Integer, <MarshalAs(UnmanagedType.LPWStr)> szAcknowledgerID As String,
                         <MarshalAs(UnmanagedType.LPWStr)> szComment As String,
                         <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=0)> pszSource As String(),
                         <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=0)> pszConditionName As String(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> pftActiveTime As Long(),
                         <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> pdwCookie As Integer(),
                         ByRef ppErrors As IntPtr)
        ''' <summary>
        ''' IidParameterIndex 0 ties ppUnk to riid, so passing the GUID of IOPCEventAreaBrowser
        ''' returns an object castable to that interface.
        ''' </summary>
        Sub CreateAreaBrowser(ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown, IidParameterIndex:=0)> ByRef ppUnk As Object)
    End Interface

    ''' <summary>
    ''' The browser keeps a current position. ChangeBrowsePosition moves it, and BrowseOPCAreas and
    ''' the GetQualified methods work relative to it, so their results depend on earlier moves.
    ''' </summary>
    <ComImport, Guid("65168857-5783-11D1-84A0-00608CB8A7E9"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCEventAreaBrowser
        Sub ChangeBrowsePosition(dwBrowseDirection As OPC_BROWSE_DIRECTION, <MarshalAs(UnmanagedType.LPWStr)> szString As String)
        Sub BrowseOPCAreas(dwBrowseFilterType As OPC_BROWSE_TYPE, <MarshalAs(UnmanagedType.LPWStr)> szFilterCriteria As String,
                           ByRef ppIEnumString As IEnumString)
        ''' <summary>
        ''' The out string comes back as a CoTaskMem LPWStr, which the marshaler copies into a
        ''' managed String and then frees.
        ''' </summary>
        Sub GetQualifiedAreaName(<MarshalAs(UnmanagedType.LPWStr)> szAreaName As String,
                                 <MarshalAs(UnmanagedType.LPWStr)> ByRef pszQualifiedAreaName As String)
        Sub GetQualifiedSourceName(<MarshalAs(UnmanagedType.LPWStr)> szSourceName As String,
                                   <MarshalAs(UnmanagedType.LPWStr)> ByRef pszQualifiedSourceName As String)
    End Interface

    ''' <summary>
    ''' This is the object returned by CreateEventSubscription; its filter and attribute choices
    ''' shape the events that reach IOPCEventSink.OnEvent.
    ''' </summary>
    <ComImport, Guid("65168855-5783-11D1-84A0-00608CB8A7E9"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCEventSubscriptionMgt
        ''' <summary>
        ''' The counts at parameter indexes 1, 5 and 7 size the arrays that follow them, so each
        ''' count must equal its array's Length.
        ''' </summary>
        Sub SetFilter(dwEventType As Integer, dwNumCategories As Integer,
                      <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> pdwEventCategories As Integer(),
                      dwLowSeverity As Integer, dwHighSeverity As Integer, dwNumAreas As Integer,
                      <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=5)> pszAreaList As String(),
                      dwNumSources As Integer,
                      <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr, SizeParamIndex:=7)> pszSourceList As String())
        Sub GetFilter(ByRef pdwEventType As Integer, ByRef pdwNumCategories As Integer, ByRef ppdwEventCategories As IntPtr,
                      ByRef pdwLowSeverity As Integer, ByRef pdwHighSeverity As Integer, ByRef pdwNumAreas As Integer,
                      ByRef ppszAreaList As IntPtr, ByRef pdwNumSources As Integer, ByRef ppszSourceList As IntPtr)
        Sub SelectReturnedAttributes(dwEventCategory As Integer, dwCount As Integer,
                                     <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=1)> dwAttributeIDs As Integer())
        Sub GetReturnedAttributes(dwEventCategory As Integer, ByRef pdwCount As Integer, ByRef ppdwAttributeIDs As IntPtr)
        ''' <summary>
        ''' Refreshed events arrive through OnEvent with bRefresh True, and bLastRefresh marks the
        ''' final batch.
        ''' </summary>
        Sub Refresh(dwConnection As Integer)
        Sub CancelRefresh(dwConnection As Integer)
        Sub GetState(<MarshalAs(UnmanagedType.Bool)> ByRef pbActive As Boolean, ByRef pdwBufferTime As Integer,
                     ByRef pdwMaxSize As Integer, ByRef phClientSubscription As Integer)
        ''' <summary>pbActive, pdwBufferTime and pdwMaxSize may be IntPtr.Zero to leave that value unchanged.</summary>
        Sub SetState(pbActive As IntPtr, pdwBufferTime As IntPtr, pdwMaxSize As IntPtr, hClientSubscription As Integer,
                     ByRef pdwRevisedBufferTime As Integer, ByRef pdwRevisedMaxSize As Integer)
    End Interface

    ''' <summary>
    ''' Event callback a subscription object calls through its connection point (Subscription
    ''' implements it).
    ''' </summary>
    <ComImport, Guid("6516885F-5783-11D1-84A0-00608CB8A7E9"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IOPCEventSink
        ''' <summary>
        ''' SizeParamIndex 3 builds an array of dwCount structures and copies their strings.
        ''' pEventAttributes stays a bare pointer, read with Marshal.GetObjectForNativeVariant at
        ''' steps of 16 bytes in a 32-bit process or 24 in a 64-bit one.
        ''' </summary>
        Sub OnEvent(hClientSubscription As Integer, <MarshalAs(UnmanagedType.Bool)> bRefresh As Boolean,
                    <MarshalAs(UnmanagedType.Bool)> bLastRefresh As Boolean, dwCount As Integer,
                    <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=3)> pEvents As ONEVENTSTRUCT())
    End Interface
#End Region

End Namespace
