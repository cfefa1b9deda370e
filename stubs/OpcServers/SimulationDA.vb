' Stand-in for an OPC DA 2.0 COM server ("Landador.SimulationDA.1"): the server object with its status,
' groups, item properties and hierarchical browsing over an in-memory address space shared by every instance
' in the process (as clients of one server process share it). Items under Simulation change on their own,
' computed from the clock since the server started; items under Memory are writable and read back what was
' written.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Landador.OPC
Imports Landador.OPC.DA

Namespace OpcServers

    ''' <summary>
    ''' An item of the address space: computed (read-only) from the seconds since the server started, or a
    ''' stored value (read/write) converted to its canonical type when written.
    ''' </summary>
    Friend Class SimItem

        Friend Shared ReadOnly Started As Date = Date.Now

        Friend ReadOnly ItemID As String
        Friend ReadOnly CanonicalType As VarEnum
        Friend ReadOnly Description As String
        Private ReadOnly mCompute As Func(Of Double, Object)
        Private ReadOnly mStep As Double
        Private mValue As Object
        Private mTime As Date = Started

        ''' <summary>A computed item: the value of the seconds elapsed, taken at the start of each step (0 = any time).</summary>
        Friend Sub New(itemID As String, type As VarEnum, description As String, compute As Func(Of Double, Object), [step] As Double)
            Me.ItemID = itemID
            CanonicalType = type
            Me.Description = description
            mCompute = compute
            mStep = [step]
        End Sub

        ''' <summary>A writable item holding a value.</summary>
        Friend Sub New(itemID As String, type As VarEnum, description As String, initial As Object)
            Me.New(itemID, type, description, Nothing, 0)
            mValue = initial
        End Sub

        Friend ReadOnly Property Rights As OPC_ACCESS_RIGHTS
            Get
                Return If(mCompute Is Nothing, OPC_ACCESS_RIGHTS.READWRITEABLE, OPC_ACCESS_RIGHTS.READABLE)
            End Get
        End Property

        Friend Function Read(ByRef time As Date) As Object
            If mCompute IsNot Nothing Then
                Dim t As Double = (Date.Now - Started).TotalSeconds
                If mStep > 0 Then t = Math.Floor(t / mStep) * mStep
                time = Started.AddSeconds(t)
                Return mCompute(t)
            End If
            SyncLock Me
                time = mTime
                Return mValue
            End SyncLock
        End Function

        ''' <summary>Returns the HRESULT of the write.</summary>
        Friend Function Write(value As Object) As Integer
            If mCompute IsNot Nothing Then Return OPCError.OPC_E_BADRIGHTS
            Dim converted As Object
            Try
                converted = ConvertTo(value, CanonicalType)
            Catch ex As Exception
                Return ConversionError(ex)
            End Try
            SyncLock Me
                mValue = converted
                mTime = Date.Now
            End SyncLock
            Return 0
        End Function

    End Class

    <ComVisible(True), Guid("c4a6defb-dded-4728-8589-61c7a97fd3e1"), ProgId("Landador.SimulationDA.1"), ClassInterface(ClassInterfaceType.None)>
    Public Class SimulationDA
        Inherits ServerBase
        Implements IOPCServer, IOPCItemProperties, IOPCBrowseServerAddressSpace

        Friend Const QualityGood As Short = &HC0S
        ''' <summary>The fastest update rate (ms) the server keeps; it is also the item scan rate.</summary>
        Friend Const MinUpdateRate As Integer = 50

        Friend Shared ReadOnly Items As Dictionary(Of String, SimItem) = New SimItem() {
            New SimItem("Simulation.Counter", VarEnum.VT_I4, "Seconds since the server started", Function(t) CInt(t), 1),
            New SimItem("Simulation.Sine", VarEnum.VT_R8, "Sine, amplitude 100, period 60 s", Function(t) 100 * Math.Sin(2 * Math.PI * t / 60), 0.1),
            New SimItem("Simulation.Ramp", VarEnum.VT_R4, "Ramp 0 to 100 in 100 s", Function(t) CSng(t Mod 100), 0.5),
            New SimItem("Simulation.Square", VarEnum.VT_BOOL, "Square wave, period 10 s", Function(t) CLng(t / 5) Mod 2 = 1, 5),
            New SimItem("Simulation.Clock", VarEnum.VT_DATE, "Server time, one step a second", Function(t) SimItem.Started.AddSeconds(t), 1),
            New SimItem("Memory.Int16", VarEnum.VT_I2, "Writable 16-bit integer", 0S),
            New SimItem("Memory.Int32", VarEnum.VT_I4, "Writable 32-bit integer", 0),
            New SimItem("Memory.Single", VarEnum.VT_R4, "Writable single", 0.0F),
            New SimItem("Memory.Double", VarEnum.VT_R8, "Writable double", 0.0R),
            New SimItem("Memory.Boolean", VarEnum.VT_BOOL, "Writable boolean", False),
            New SimItem("Memory.String", VarEnum.VT_BSTR, "Writable string", String.Empty),
            New SimItem("Memory.DateTime", VarEnum.VT_DATE, "Writable date and time", SimItem.Started),
            New SimItem("Memory.Arrays.Int32", VarEnum.VT_ARRAY Or VarEnum.VT_I4, "Writable array of 32-bit integers", New Integer(4) {})
        }.ToDictionary(Function(i) i.ItemID)

        ''' <summary>Properties every item has: ID, description, type (Nothing = the item's canonical type).</summary>
        Private Shared ReadOnly sProperties As Tuple(Of Integer, String, VarEnum?)() = {
            Tuple.Create(1, "Item Canonical DataType", New VarEnum?(VarEnum.VT_I2)),
            Tuple.Create(2, "Item Value", New VarEnum?()),
            Tuple.Create(3, "Item Quality", New VarEnum?(VarEnum.VT_I2)),
            Tuple.Create(4, "Item Timestamp", New VarEnum?(VarEnum.VT_DATE)),
            Tuple.Create(5, "Item Access Rights", New VarEnum?(VarEnum.VT_I4)),
            Tuple.Create(6, "Server Scan Rate", New VarEnum?(VarEnum.VT_R4)),
            Tuple.Create(101, "Item Description", New VarEnum?(VarEnum.VT_BSTR))}

        Private ReadOnly mGroups As New List(Of SimulationDAGroup)
        Private mLastGroupHandle As Integer
        Private mLastUpdate As Date
        Private mPosition As String = String.Empty
        ''' <summary>A group sent data to its client.</summary>
        Friend Sub Updated()
            mLastUpdate = Date.Now
        End Sub

        Private Shared Function findItem(itemID As String) As SimItem
            If String.IsNullOrEmpty(itemID) Then Fail(OPCError.OPC_E_INVALIDITEMID)
            Dim item As SimItem = Nothing
            If Not Items.TryGetValue(itemID, item) Then Fail(OPCError.OPC_E_UNKNOWNITEMID)
            Return item
        End Function

#Region "IOPCServer"
        Public Sub AddGroup(szName As String, bActive As Boolean, dwRequestedUpdateRate As Integer, hClientGroup As Integer, pTimeBias As IntPtr, pPercentDeadband As IntPtr,
                            dwLCID As Integer, ByRef phServerGroup As Integer, ByRef pRevisedUpdateRate As Integer, ByRef riid As Guid, ByRef ppUnk As Object) Implements IOPCServer.AddGroup
            Dim group As SimulationDAGroup
            SyncLock mGroups
                If String.IsNullOrEmpty(szName) Then szName = "Group" & (mLastGroupHandle + 1)
                If mGroups.Exists(Function(g) g.Name = szName) Then Fail(OPCError.OPC_E_DUPLICATENAME)
                mLastGroupHandle += 1
                group = New SimulationDAGroup(Me, szName, mLastGroupHandle, hClientGroup, dwLCID,
                                              If(pTimeBias = IntPtr.Zero, 0, Marshal.ReadInt32(pTimeBias)),
                                              If(pPercentDeadband = IntPtr.Zero, 0, SimulationDAGroup.ReadSingle(pPercentDeadband)))
                group.SetActiveRate(bActive, dwRequestedUpdateRate)
                mGroups.Add(group)
            End SyncLock
            phServerGroup = group.ServerHandle
            pRevisedUpdateRate = group.UpdateRate
            ppUnk = group
        End Sub

        ''' <summary>
        ''' This stub ignores dwLocale, so the text never varies with the requested locale, unlike
        ''' an OPC DA server, which returns the error string for that locale.
        ''' </summary>
        Public Overloads Sub GetErrorString(dwError As Integer, dwLocale As Integer, ByRef ppString As String) Implements IOPCServer.GetErrorString
            ppString = ErrorString(dwError)
        End Sub

        ''' <summary>
        ''' This stub throws NotImplementedException for every name, whereas an OPC DA server
        ''' returns the group of this client that has that name.
        ''' </summary>
        Public Sub GetGroupByName(szName As String, ByRef riid As Guid, ByRef ppUnk As Object) Implements IOPCServer.GetGroupByName
            Throw New NotImplementedException
        End Sub

        Public Function GetStatus(ByRef ppServerStatus As IntPtr) As Integer Implements IOPCServer.GetStatus
            Dim status As SERVER_STATUS_32 = If(IntPtr.Size = 8, New SERVER_STATUS_64, New SERVER_STATUS_32)
            Dim version As Version = GetType(SimulationDA).Assembly.GetName.Version
            With status
                .ftStartTime = SimItem.Started.ToFileTime
                .ftCurrentTime = Date.Now.ToFileTime
                .ftLastUpdateTime = If(mLastUpdate = Date.MinValue, 0, mLastUpdate.ToFileTime)
                .eServerState = OPC_SERVER_STATUS.RUNNING
                SyncLock mGroups
                    .dwGroupCount = mGroups.Count
                End SyncLock
                .dwBandWidth = -1
                .wMajorVersion = CShort(version.Major)
                .wMinorVersion = CShort(version.Minor)
                .wBuildNumber = CShort(version.Build)
                .szVendorInfo = "Landador simulation OPC DA server (stand-in)"
            End With
            ppServerStatus = Struct(status)
            Return 0
        End Function

        Public Sub RemoveGroup(hServerGroup As Integer, bForce As Boolean) Implements IOPCServer.RemoveGroup
            SyncLock mGroups
                Dim group As SimulationDAGroup = mGroups.Find(Function(g) g.ServerHandle = hServerGroup)
                If group Is Nothing Then Fail(E_INVALIDARG)
                group.Close()
                mGroups.Remove(group)
            End SyncLock
        End Sub

        Friend Function GroupNameInUse(name As String, other As SimulationDAGroup) As Boolean
            SyncLock mGroups
                Return mGroups.Exists(Function(g) g IsNot other AndAlso g.Name = name)
            End SyncLock
        End Function
#End Region

#Region "IOPCItemProperties"
        Public Sub QueryAvailableProperties(szItemID As String, ByRef pdwCount As Integer, ByRef ppPropertyIDs As IntPtr, ByRef ppDescriptions As IntPtr, ByRef ppvtDataTypes As IntPtr) Implements IOPCItemProperties.QueryAvailableProperties
            Dim item As SimItem = findItem(szItemID)
            pdwCount = sProperties.Length
            ppPropertyIDs = Int32s(sProperties.Select(Function(p) p.Item1).ToArray)
            ppDescriptions = Strings(sProperties.Select(Function(p) p.Item2).ToArray)
            ppvtDataTypes = Int16s(sProperties.Select(Function(p) CShort(If(p.Item3, item.CanonicalType))).ToArray)
        End Sub

        Public Sub GetItemProperties(szItemID As String, dwCount As Integer, pdwPropertyIDs() As Integer, ByRef ppvData As IntPtr, ByRef ppErrors As IntPtr) Implements IOPCItemProperties.GetItemProperties
            Dim item As SimItem = findItem(szItemID)
            Dim time As Date
            Dim value As Object = item.Read(time)
            Dim values(dwCount - 1) As Object, errors(dwCount - 1) As Integer
            For i As Integer = 0 To dwCount - 1
                Select Case pdwPropertyIDs(i)
                    Case 1 : values(i) = CShort(item.CanonicalType)
                    Case 2 : values(i) = value
                    Case 3 : values(i) = QualityGood
                    Case 4 : values(i) = time
                    Case 5 : values(i) = CInt(item.Rights)
                    Case 6 : values(i) = CSng(MinUpdateRate)
                    Case 101 : values(i) = item.Description
                    Case Else : errors(i) = OPCError.OPC_E_INVALID_PID
                End Select
            Next
            ppvData = Variants(values)
            ppErrors = Int32s(errors)
        End Sub

        ''' <summary>No property of these items is an item of its own.</summary>
        Public Sub LookupItemIDs(szItemID As String, dwCount As Integer, pdwPropertyIDs() As Integer, ByRef ppszNewItemIDs As IntPtr, ByRef ppErrors As IntPtr) Implements IOPCItemProperties.LookupItemIDs
            findItem(szItemID)
            ppszNewItemIDs = Strings(New String(dwCount - 1) {})
            ppErrors = Int32s(pdwPropertyIDs.Take(dwCount).Select(Function(id) If(sProperties.Any(Function(p) p.Item1 = id), E_FAIL, CInt(OPCError.OPC_E_INVALID_PID))).ToArray)
        End Sub
#End Region

#Region "IOPCBrowseServerAddressSpace"
        Public Sub QueryOrganization(ByRef pNameSpaceType As OPC_NAMESPACE_TYPE) Implements IOPCBrowseServerAddressSpace.QueryOrganization
            pNameSpaceType = OPC_NAMESPACE_TYPE.HIERARCHIAL
        End Sub

        Public Sub ChangeBrowsePosition(dwBrowseDirection As OPC_BROWSE_DIRECTION, szString As String) Implements IOPCBrowseServerAddressSpace.ChangeBrowsePosition
            Select Case dwBrowseDirection
                Case OPC_BROWSE_DIRECTION.UP
                    If mPosition = String.Empty Then Fail(E_FAIL)
                    mPosition = mPosition.Substring(0, Math.Max(mPosition.LastIndexOf("."c), 0))
                Case OPC_BROWSE_DIRECTION.DOWN
                    If Not Children(Items.Keys, mPosition, True).Contains(szString) Then Fail(E_INVALIDARG)
                    mPosition = Qualified(mPosition, szString)
                Case Else
                    If Not String.IsNullOrEmpty(szString) AndAlso Not IsBranch(Items.Keys, szString) Then Fail(E_INVALIDARG)
                    mPosition = If(szString, String.Empty)
            End Select
        End Sub

        ''' <summary>
        ''' vtDataTypeFilter and dwAccessRightsFilter are ignored in this stub, so no item is left
        ''' out for its type or access rights, unlike an OPC DA server, which returns only the items
        ''' that pass those filters.
        ''' </summary>
        Public Sub BrowseOPCItemIDs(dwBrowseFilterType As OPC_BROWSE_TYPE, szFilterCriteria As String, vtDataTypeFilter As Short, dwAccessRightsFilter As Integer, ByRef ppIEnumString As IEnumString) Implements IOPCBrowseServerAddressSpace.BrowseOPCItemIDs
            Dim names As IEnumerable(Of String)
            Select Case dwBrowseFilterType
                Case OPC_BROWSE_TYPE.BRANCH : names = Children(Items.Keys, mPosition, True)
                Case OPC_BROWSE_TYPE.LEAF : names = Children(Items.Keys, mPosition, False)
                Case Else : names = Items.Keys
            End Select
            ppIEnumString = New EnumString(Matching(names, szFilterCriteria))
        End Sub

        Public Sub GetItemID(szItemDataID As String, ByRef szItemID As String) Implements IOPCBrowseServerAddressSpace.GetItemID
            Dim id As String = If(String.IsNullOrEmpty(szItemDataID), mPosition, Qualified(mPosition, szItemDataID))
            If id <> String.Empty AndAlso Not Items.ContainsKey(id) AndAlso Not IsBranch(Items.Keys, id) Then Fail(E_INVALIDARG)
            szItemID = id
        End Sub
#End Region


    End Class

End Namespace
