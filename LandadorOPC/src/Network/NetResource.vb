' Turns Windows network browsing through mpr.dll (WNetOpenEnum, WNetEnumResource, WNetCloseEnum)
' into a tree that expands on demand. A NetResource built with New is the root. Its Children and
' Printers properties call getChildren once each. getChildren opens an enumeration scoped to this
' resource, reads NET_RESOURCE records in batches from an unmanaged buffer, and wraps each record
' in a child NetResource inside a NetResourceCollection. If the native library cannot be loaded,
' child names come from NetNeighbourhood.Children, chosen by depth. The remaining properties
' return fields of the resource's own record.
#Region "Imports"
Imports System
Imports System.Runtime.InteropServices
#End Region

Namespace Network
''' <summary>
''' An enumeration of ResourceDisplayType
''' </summary>
Friend Enum RESOURCE_DISPLAYTYPE As Integer
    GENERIC = &H0
    DOMAIN = &H1
    SERVER = &H2
    SHARE = &H3
    FILE = &H4
    GROUP = &H5
    NETWORK = &H6
    ROOT = &H7
    SHAREADMIN = &H8
    DIRECTORY = &H9
    TREE = &HA
    NDSCONTAINER = &HB
    ''' <summary>
    ''' Enumeration never reports this value here; ResourceType and ResourceTypeName substitute it
    ''' for entries flagged as printers.
    ''' </summary>
    PRINTER = &HFF
End Enum

Friend Class NetResource
    ' Structures
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure NET_RESOURCE
        ''' <summary>
        ''' The record is read straight out of the buffer filled by WNetEnumResource and is also
        ''' handed to WNetOpenEnum, so the sequential field order, the Integer enum widths and the
        ''' Auto charset fix every offset; reordering fields breaks both calls.
        ''' </summary>
        Public dwScope As RESOURCE_SCOPE
        Public dwType As RESOURCE_TYPE
        Public dwDisplayType As RESOURCE_DISPLAYTYPE
        Public dwUsage As RESOURCE_USAGE
        ''' <summary>
        ''' Each string field is a pointer to a string in the platform charset; marshalling turns it
        ''' into a managed String or Nothing.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    Private Enum RESOURCE_SCOPE As Integer
        CONNECTED = &H1
        GLOBALNET = &H2
        REMEMBERED = &H3
        RECENT = &H4
        CONTEXT = &H5
    End Enum

    Private Enum RESOURCE_TYPE As Integer
        ANY = &H0
        DISK = &H1
        PRINT = &H2
        RESERVED = &H8
    End Enum

    Private Enum RESOURCE_USAGE As Integer
        ALL_0 = &H0
        CONNECTABLE = &H1
        CONTAINER = &H2
        NOLOCALDEVICE = &H4
        SIBLING = &H8
        ATTACHED = &H10
        ''' <summary>
        ''' This is the usage every enumeration in this class passes: 1 Or 2 Or 16 = 19.
        ''' </summary>
        ALL = CONNECTABLE Or CONTAINER Or ATTACHED
        RESERVED = &H80000000
    End Enum

    <DllImport("mpr.dll", EntryPoint:="WNetEnumResource", CharSet:=CharSet.Auto)> _
    Private Shared Function WNetEnumResource(ByVal hEnum As IntPtr, _
            ByRef lpcCount As Integer, ByVal lpBuffer As IntPtr, _
            ByRef lpBufferSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' lpNetResource is declared As Object with AsAny so that the same import accepts Nothing,
    ''' which enumerates from the top of the network, or this resource's NET_RESOURCE, which
    ''' enumerates inside it.
    ''' </summary>
    <DllImport("mpr.dll", EntryPoint:="WNetOpenEnum", CharSet:=CharSet.Auto)> _
    Private Shared Function WNetOpenEnum(ByVal dwScope As RESOURCE_SCOPE, _
            ByVal dwType As RESOURCE_TYPE, ByVal dwUsage As RESOURCE_USAGE, _
            <[In](), MarshalAs(UnmanagedType.AsAny)> ByVal lpNetResource As Object, ByRef lphEnum As IntPtr) As Integer
    End Function

    <DllImport("mpr.dll", EntryPoint:="WNetCloseEnum", CharSet:=CharSet.Auto)> _
    Private Shared Function WNetCloseEnum(ByVal hEnum As IntPtr) As Integer
    End Function


    ''' <summary>
    ''' For the root this record stays at its default, so all its string properties return Nothing.
    ''' </summary>
    Private mvNetRes As NET_RESOURCE
    ' Variable to keep track of whether we've already looked for children...
    Private mvGotChildren As Boolean
    ' Variable to keep track of whether we've already looked for Printers...
    Private mvGotPrinters As Boolean
    ''' <summary>
    ''' Children and Printers are cached separately, each guarded by its own mvGot flag.
    ''' </summary>
    Private mvChildren As NetResourceCollection
    Private mvPrinters As NetResourceCollection
    ''' <summary>
    ''' True only for instances made with New; every child is created with this field set to False.
    ''' </summary>
    Private mvAmRoot As Boolean
    ''' <summary>
    ''' Set only on entries found by a printer enumeration whose display type is SHARE.
    ''' </summary>
    Private mvAmPrinter As Boolean
    ''' <summary>
    ''' Display types of the stand-in's resources by depth: networks, workgroups, computers.
    ''' </summary>
    Private Shared ReadOnly sLevels() As RESOURCE_DISPLAYTYPE = {RESOURCE_DISPLAYTYPE.NETWORK, RESOURCE_DISPLAYTYPE.DOMAIN, RESOURCE_DISPLAYTYPE.SERVER}

    ''' <summary>
    ''' Called by the Children property.  Worker method to get the children
    ''' of this NetResource.
    ''' </summary>
    Private Sub getChildren(ByVal printer As Boolean)
        ' Get the children of this NetResource
        Dim lRetVal As Integer
        Dim hEnum As IntPtr
        ' This is a zero handle until WNetOpenEnum writes the real one back through the ByRef
        ' parameter.
        hEnum = New IntPtr
        Dim lpBuffer As IntPtr
        Dim lpBufferSize As Integer
        Dim rType As RESOURCE_TYPE

        ' The collection is replaced before enumerating, so a failed attempt leaves an empty
        ' collection rather than stale entries.
        If printer Then
            mvPrinters = New NetResourceCollection
            rType = RESOURCE_TYPE.PRINT
        Else
            mvChildren = New NetResourceCollection
            rType = RESOURCE_TYPE.DISK
        End If

        ' Tell Network Neighborhood to start looking for resources...
        Try
            ' The root passes Nothing, and any other resource passes its own record so that the OS
            ' lists what lies beneath it.
            If mvAmRoot Then
                lRetVal = WNetOpenEnum(RESOURCE_SCOPE.GLOBALNET, rType, RESOURCE_USAGE.ALL, Nothing, hEnum)
            Else
                lRetVal = WNetOpenEnum(RESOURCE_SCOPE.GLOBALNET, rType, RESOURCE_USAGE.ALL, mvNetRes, hEnum)
            End If
            ' Bail out if there was an error
            If Not lRetVal = 0 Then
                ' The got flag stays False here, so the next read of Children or Printers tries
                ' the enumeration again.
                Return
            End If
        Catch excep As DllNotFoundException
            ' mpr.dll is Windows' own: elsewhere the stand-in of the network neighbourhood answers
            ' for this machine (a network, the workgroup, this computer), with no printers.
            Dim level As Integer = If(mvAmRoot, 0, Array.IndexOf(sLevels, mvNetRes.dwDisplayType) + 1)
            ' Depth is one past this resource's position in sLevels, with the root at 0. For
            ' example, a DOMAIN child (index 1) asks for level 2 and gets SERVER entries. A
            ' printer request adds nothing.
            For Each name As String In If(printer, New String() {}, NetNeighbourhood.Children(level))
                ' Each child gets the display type of its level, which is how its own later lookup
                ' finds the next depth.
                mvChildren.Add(New NetResource With {.mvAmRoot = False, .mvNetRes = New NET_RESOURCE With {.lpRemoteName = name, .dwDisplayType = sLevels(level)}})
            Next
            ' Only the flag is set for a printer request, because the loop above added no entries.
            If printer Then mvGotPrinters = True Else mvGotChildren = True
            Return
        Catch excep As Exception
            MsgBox(excep.Message)
        End Try

        ' Allocate 16k, same as Explorer seems to.
        lpBufferSize = 16384
        ' This unmanaged buffer is reused for every batch and must be freed on every exit path
        ' below.
        lpBuffer = Marshal.AllocHGlobal(lpBufferSize)
        ' WNetEnumResource is called repeatedly, each batch filling at most this 16384-byte
        ' buffer, until it reports that no more items remain (259).
        Do
            ' A count of -1 asks WNetEnumResource for as many entries as fit in the buffer; on
            ' return it holds the number actually written.
            Dim dwCount As Integer = -1
            ' This is reset each pass because the call writes back through the ByRef size.
            lpBufferSize = 16384
            lRetVal = WNetEnumResource(hEnum, dwCount, lpBuffer, lpBufferSize)
            If lRetVal = 259 Then Exit Do

            ' Bail out if there was an error
            If Not lRetVal = 0 OrElse dwCount < 1 Then
                ' On an error or an empty batch, both the buffer and the handle are released, and
                ' the got flag is left unset so a later read retries.
                Marshal.FreeHGlobal(lpBuffer)
                WNetCloseEnum(hEnum)
                Return
            End If

            ' The buffer address is kept as a 64-bit number so the pointer arithmetic below works
            ' in both 32- and 64-bit processes.
            Dim bufferPos As Long = lpBuffer.ToInt64
            For i As Integer = 0 To dwCount - 1
                ' Marshalling copies the pointed-to strings into managed strings, so the child
                ' keeps valid data after the buffer is freed.
                Dim o As NET_RESOURCE = DirectCast(Marshal.PtrToStructure(New IntPtr(bufferPos), GetType(NET_RESOURCE)), NET_RESOURCE)

                Dim netRes As NET_RESOURCE
                Dim newChild As NetResource

                netRes = o
                newChild = New NetResource
                newChild.mvNetRes = netRes
                newChild.mvAmRoot = False

                ' Only shares found during a printer enumeration are marked as printers; other
                ' print-enumeration entries keep their OS display type.
                If printer AndAlso netRes.dwDisplayType = RESOURCE_DISPLAYTYPE.SHARE Then
                    newChild.mvAmPrinter = True
                End If

                ' Add this child to the collection
                If printer Then
                    mvPrinters.Add(newChild)
                Else
                    mvChildren.Add(newChild)
                End If
                ' Records sit back to back in the buffer, so the next one starts exactly one
                ' NET_RESOURCE size further on.
                bufferPos = bufferPos + Marshal.SizeOf(netRes)

            Next
        Loop

        ' Normal exit after the end-of-items result: the buffer and then the handle are released
        ' before the results are marked as fetched.
        Marshal.FreeHGlobal(lpBuffer)

        ' Close the network connection
        WNetCloseEnum(hEnum)

        ' Sì, we got 'em...
        If printer Then
            ' Once set, Printers returns the cached collection without querying the network again.
            mvGotPrinters = True
        Else
            mvGotChildren = True
        End If
    End Sub

    Public Sub New()
        ' Only this constructor marks an instance as the root, so browsing must start from a
        ' NetResource built with New.
        mvAmRoot = True
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Returns the children of this NetResource
    ''' </summary>
    Public ReadOnly Property Children() As NetResourceCollection
        Get
            ' The first read enumerates. Later reads return the cached collection until an
            ' enumeration succeeds, which sets the flag.
            If Not mvGotChildren Then
                getChildren(False)
            End If

            Return mvChildren
        End Get
    End Property

    Public ReadOnly Property IsPrinter() As Boolean
        Get
            Return mvAmPrinter
        End Get
    End Property

    Public ReadOnly Property Printers() As NetResourceCollection
        Get
            ' This works like Children but enumerates print resources into a separate collection.
            If Not mvGotPrinters Then
                getChildren(True)
            End If
            Return mvPrinters
        End Get
    End Property

    ''' <summary>
    ''' OS assigned description of this resource.
    ''' </summary>
    Public ReadOnly Property Comment() As String
        Get
            Return mvNetRes.lpComment
        End Get
    End Property

    ''' <summary>
    ''' Does this resource have a local device name assigned to it?
    ''' </summary>
    Public ReadOnly Property LocalName() As String
        Get
            Return mvNetRes.lpLocalName
        End Get
    End Property

    ''' <summary>
    ''' The name of the network provider who administers this resource.
    ''' </summary>
    Public ReadOnly Property Provider() As String
        Get
            Return mvNetRes.lpProvider
        End Get
    End Property

    ''' <summary>
    ''' The UNC path to this resource.
    ''' </summary>
    Public ReadOnly Property RemoteName() As String
        Get
            Return mvNetRes.lpRemoteName
        End Get
    End Property

    ''' <summary>
    ''' The display type of this resource
    ''' </summary>
    Public ReadOnly Property ResourceType() As RESOURCE_DISPLAYTYPE
        Get
            ' Printer entries report PRINTER even though their stored display type is SHARE.
            If Not mvAmPrinter Then
                Return mvNetRes.dwDisplayType
            Else
                Return RESOURCE_DISPLAYTYPE.PRINTER
            End If
        End Get
    End Property

    Public ReadOnly Property ResourceTypeName() As String
        Get
            If mvAmPrinter Then
                Return "Printer"
            Else
                ' Display types outside the listed values fall back to "Generic", the same text as
                ' GENERIC itself.
                Select Case mvNetRes.dwDisplayType
                    Case RESOURCE_DISPLAYTYPE.GENERIC
                        Return "Generic"
                    Case RESOURCE_DISPLAYTYPE.DOMAIN
                        Return "Domain"
                    Case RESOURCE_DISPLAYTYPE.SERVER
                        Return "Server"
                    Case RESOURCE_DISPLAYTYPE.SHARE
                        Return "Share"
                    Case RESOURCE_DISPLAYTYPE.FILE
                        Return "File"
                    Case RESOURCE_DISPLAYTYPE.GROUP
                        Return "Group"
                    Case RESOURCE_DISPLAYTYPE.NETWORK
                        Return "Network"
                    Case RESOURCE_DISPLAYTYPE.ROOT
                        Return "Root"
                    Case RESOURCE_DISPLAYTYPE.SHAREADMIN
                        Return "AdminShare"
                    Case RESOURCE_DISPLAYTYPE.DIRECTORY
                        Return "Directory"
                    Case RESOURCE_DISPLAYTYPE.TREE
                        Return "Tree"
                    Case RESOURCE_DISPLAYTYPE.NDSCONTAINER
                        Return "NDSContainer"
                    Case Else
                        Return "Generic"
                End Select
            End If
        End Get
    End Property

    ''' <summary>
    ''' The "proper" name of the share...
    ''' </summary>
    Public ReadOnly Property ShortName() As String
        Get
            ' This is a 1-based position of the last backslash, or 0 when there is none. For
            ' example, for "\\SERVER\share" it is 9.
            Dim backslashPos As Integer = InStrRev(mvNetRes.lpRemoteName, "\", Compare:=CompareMethod.Binary)
            ' This keeps the text after the last backslash: with length 14 and position 9 it takes
            ' the right 5 characters, "share". A name without a backslash is returned whole.
            Return Right(mvNetRes.lpRemoteName, Len(mvNetRes.lpRemoteName) - backslashPos)
        End Get
    End Property

#End Region

End Class ' NetResource class

''' <summary>
''' A typed collection of NetResource objects.
''' </summary>
<Serializable()> _
Friend Class NetResourceCollection
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The same NetResource instances are added, not copies, so both collections share their
    ''' entries.
    ''' </summary>
    Public Sub New(ByVal valueCollection As NetResourceCollection)
        Me.AddRange(valueCollection)
    End Sub

    Public Sub New(ByVal value() As NetResource)
        Me.AddRange(value)
    End Sub

#Region "Public Methods"
    Default Public ReadOnly Property Item(ByVal index As Integer) As NetResource
        Get
            ' The stored object is cast back to NetResource; indexes outside the list raise the
            ' underlying list's exception.
            Return DirectCast(Me.List.Item(index), NetResource)
        End Get
    End Property

    Public Function Add(ByVal value As NetResource) As Integer
        Return MyBase.List.Add(value)
    End Function

    ''' <summary>
    ''' Entries are appended in array order through Add, so each one goes through the typed Add.
    ''' </summary>
    Public Sub AddRange(ByVal value() As NetResource)
        Dim cnt As Integer = 0
        While (cnt < value.Length)
            Me.Add(value(cnt))
            cnt = cnt + 1
        End While
    End Sub

    ''' <summary>
    ''' This walks the source by index up to its Count and appends each entry in order.
    ''' </summary>
    Public Sub AddRange(ByVal valueCollection As NetResourceCollection)
        Dim cnt As Integer = 0
        While (cnt < valueCollection.Count)
            Me.Add(DirectCast(valueCollection.Item(cnt), NetResource))
            cnt = cnt + 1
        End While
    End Sub

    ''' <summary>
    ''' List.Contains compares entries with NetResource.Equals, which this class does not override,
    ''' so a match is the same instance.
    ''' </summary>
    Public Function Contains(ByVal value As NetResource) As Boolean
        Return MyBase.List.Contains(value)
    End Function

    Public Sub CopyTo(ByVal array() As NetResource, ByVal index As Integer)
        MyBase.List.CopyTo(array, index)
    End Sub

    Public Function IndexOf(ByVal value As NetResource) As Integer
        Return MyBase.List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As NetResource)
        MyBase.List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As NetResource)
        MyBase.List.Remove(value)
    End Sub

#End Region

End Class ' NetResourceCollection class
End Namespace
