' Stand-in for the OPC Foundation UA .NET stack (Opc.Ua.Server): the master node manager that serves Read,
' Write, Browse and Call from the nodes of its node managers, the CustomNodeManager2 base class, the standard
' nodes (namespace 0) and the demo server the client reaches at ports no started server owns. Written from
' the callers in this repository; not the real stack.
Namespace Opc.Ua.Server

    Public Interface INodeManager
        ReadOnly Property NamespaceUris As IEnumerable(Of String)
        ''' <summary>Builds the nodes. externalReferences collects references to add to nodes of other managers
        ''' (e.g. from ObjectIds.ObjectsFolder to a new folder).</summary>
        Sub CreateAddressSpace(externalReferences As IDictionary(Of NodeId, IList(Of IReference)))
        Sub DeleteAddressSpace()
        ''' <summary>The NodeState with that id, or Nothing when the node is not this manager's.</summary>
        Function GetManagerHandle(nodeId As NodeId) As Object
    End Interface

    ''' <summary>Base class of a node manager: owns one or more namespaces and the nodes added with
    ''' AddPredefinedNode (with all their children, also those added later).</summary>
    Public Class CustomNodeManager2
        Implements INodeManager, IDisposable

        Private ReadOnly mNodes As New Dictionary(Of NodeId, NodeState)
        Private ReadOnly mRoots As New List(Of NodeState)
        Private ReadOnly mUris As String()

        Protected Sub New(server As IServerInternal, configuration As ApplicationConfiguration, ParamArray namespaceUris As String())
            Me.Server = server
            mUris = If(namespaceUris, New String() {})
            NamespaceIndexes = mUris.Select(Function(u) server.NamespaceUris.GetIndexOrAppend(u)).ToArray()
            SystemContext = New SystemContext With {.NamespaceUris = server.NamespaceUris, .UserIdentity = New UserIdentity()}
        End Sub

        Public ReadOnly Property Server As IServerInternal
        Public ReadOnly Property SystemContext As SystemContext
        Public ReadOnly Property Lock As New Object()
        Public ReadOnly Property NamespaceIndexes As UShort()
        Public ReadOnly Property NamespaceIndex As UShort
            Get
                Return If(NamespaceIndexes.Length > 0, NamespaceIndexes(0), 0US)
            End Get
        End Property
        Public ReadOnly Property NamespaceUris As IEnumerable(Of String) Implements INodeManager.NamespaceUris
            Get
                Return mUris
            End Get
        End Property

        Public Overridable Sub CreateAddressSpace(externalReferences As IDictionary(Of NodeId, IList(Of IReference))) Implements INodeManager.CreateAddressSpace
        End Sub

        Public Overridable Sub DeleteAddressSpace() Implements INodeManager.DeleteAddressSpace
            SyncLock Lock
                mNodes.Clear() : mRoots.Clear()
            End SyncLock
        End Sub

        Public Overridable Function GetManagerHandle(nodeId As NodeId) As Object Implements INodeManager.GetManagerHandle
            Return Find(nodeId)
        End Function

        ''' <summary>Adds a node and its children to this manager.</summary>
        Protected Overridable Sub AddPredefinedNode(context As ISystemContext, node As NodeState)
            SyncLock Lock
                mRoots.Add(node)
                Index(node)
            End SyncLock
        End Sub

        Private Sub Index(node As NodeState)
            If node.NodeId IsNot Nothing Then mNodes(node.NodeId) = node
            For Each c In node.GetChildren()
                Index(c)
            Next
        End Sub

        ''' <summary>Adds a reference from a node of another manager to a node of this one.</summary>
        Protected Shared Sub AddExternalReference(sourceId As NodeId, referenceTypeId As NodeId, isInverse As Boolean, targetId As NodeId, externalReferences As IDictionary(Of NodeId, IList(Of IReference)))
            Dim refs As IList(Of IReference) = Nothing
            If Not externalReferences.TryGetValue(sourceId, refs) Then
                refs = New List(Of IReference)
                externalReferences(sourceId) = refs
            End If
            refs.Add(New NodeStateReference(referenceTypeId, isInverse, targetId))
        End Sub

        Public Function Find(nodeId As NodeId) As NodeState
            If NodeId.IsNull(nodeId) OrElse Not NamespaceIndexes.Contains(nodeId.NamespaceIndex) Then Return Nothing
            SyncLock Lock
                Dim n As NodeState = Nothing
                If mNodes.TryGetValue(nodeId, n) Then Return n
                ' children added after AddPredefinedNode are indexed on first use.
                For Each r In mRoots
                    Index(r)
                Next
                mNodes.TryGetValue(nodeId, n)
                Return n
            End SyncLock
        End Function

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Serves the services from the nodes of all node managers (the standard nodes first).</summary>
    Public Class MasterNodeManager
        Implements IDisposable

        Private ReadOnly mManagers As New List(Of INodeManager)
        Private ReadOnly mServer As IServerInternal
        Private ReadOnly mLock As New Object()

        Public Sub New(server As IServerInternal, configuration As ApplicationConfiguration, dynamicNamespaceUri As String, ParamArray additionalManagers As INodeManager())
            mServer = server
            ' dynamicNamespaceUri is ignored here, whereas the stack registers it in the server's
            ' namespace table for its core node manager.
            mManagers.Add(New CoreNodeManager(server, configuration))
            If additionalManagers IsNot Nothing Then mManagers.AddRange(additionalManagers.Where(Function(m) m IsNot Nothing))
        End Sub

        Public ReadOnly Property NodeManagers As IList(Of INodeManager)
            Get
                Return mManagers.AsReadOnly()
            End Get
        End Property

        Public Overridable Sub Startup()
            Dim external As New Dictionary(Of NodeId, IList(Of IReference))
            For Each m In mManagers
                m.CreateAddressSpace(external)
            Next
            For Each pair In external
                Dim source As NodeState = FindNode(pair.Key)
                If source Is Nothing Then Continue For
                For Each r In pair.Value
                    source.AddReference(r.ReferenceTypeId, r.IsInverse, r.TargetId)
                Next
            Next
        End Sub

        Public Overridable Sub Shutdown()
            For Each m In mManagers
                m.DeleteAddressSpace()
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Shutdown()
        End Sub

        Public Function FindNode(nodeId As NodeId) As NodeState
            If NodeId.IsNull(nodeId) Then Return Nothing
            For Each m In mManagers
                Dim n As NodeState = TryCast(m.GetManagerHandle(nodeId), NodeState)
                If n IsNot Nothing Then Return n
            Next
            Return Nothing
        End Function

        Friend Function FindSuperType(typeId As NodeId) As NodeId
            Dim super As NodeId = Nothing
            If CoreNodeManager.ReferenceSuperTypes.TryGetValue(typeId, super) Then Return super
            Return TryCast(FindNode(typeId), DataTypeState)?.SuperTypeId
        End Function

        ''' <summary>Values cross the "wire" as copies, with structures wrapped in extension objects.</summary>
        Private Shared Function Encode(value As Object) As Object
            value = Utils.Clone(value)
            If TypeOf value Is IEncodeable Then Return New ExtensionObject(value)
            If TypeOf value Is IEncodeable() Then Return DirectCast(value, IEncodeable()).Select(Function(e) New ExtensionObject(e)).ToArray()
            Return value
        End Function
        Private Shared Function Decode(value As Object) As Object
            value = Utils.Clone(value)
            If TypeOf value Is ExtensionObject AndAlso TypeOf DirectCast(value, ExtensionObject).Body Is IEncodeable Then Return DirectCast(value, ExtensionObject).Body
            Return value
        End Function

        Public Function Read(context As ISystemContext, nodeId As NodeId, attributeId As UInteger) As DataValue
            Dim node As NodeState = FindNode(nodeId)
            If node Is Nothing Then Return New DataValue(Nothing, StatusCodes.BadNodeIdUnknown)
            SyncLock mLock
                Dim v As BaseVariableState = TryCast(node, BaseVariableState)
                Dim value As Object
                ' Only the attributes below are served. InverseName, Symmetric and
                ' ContainsNoLoops, which the stack serves for reference type and view nodes, give
                ' BadAttributeIdInvalid here.
                Select Case attributeId
                    Case Attributes.NodeId : value = node.NodeId
                    Case Attributes.NodeClass : value = CInt(node.NodeClass)
                    Case Attributes.BrowseName : value = node.BrowseName
                    Case Attributes.DisplayName : value = node.DisplayName
                    Case Attributes.Description : value = node.Description
                    Case Attributes.WriteMask : value = node.WriteMask
                    Case Attributes.UserWriteMask : value = node.UserWriteMask
                    Case Attributes.IsAbstract
                        If Not TypeOf node Is DataTypeState Then Return New DataValue(Nothing, StatusCodes.BadAttributeIdInvalid)
                        value = DirectCast(node, DataTypeState).IsAbstract
                    Case Attributes.EventNotifier
                        If Not TypeOf node Is BaseObjectState Then Return New DataValue(Nothing, StatusCodes.BadAttributeIdInvalid)
                        value = DirectCast(node, BaseObjectState).EventNotifier
                    Case Attributes.Executable, Attributes.UserExecutable
                        Dim m As MethodState = TryCast(node, MethodState)
                        If m Is Nothing Then Return New DataValue(Nothing, StatusCodes.BadAttributeIdInvalid)
                        value = If(attributeId = Attributes.Executable, m.Executable, m.UserExecutable)
                    Case Attributes.Value To Attributes.Historizing
                        If v Is Nothing Then Return New DataValue(Nothing, StatusCodes.BadAttributeIdInvalid)
                        Select Case attributeId
                            Case Attributes.Value
                                If (v.AccessLevel And v.UserAccessLevel And AccessLevels.CurrentRead) = 0 Then Return New DataValue(Nothing, StatusCodes.BadNotReadable)
                                value = v.Value
                                If v.OnSimpleReadValue IsNot Nothing Then
                                    Dim r As ServiceResult = v.OnSimpleReadValue(context, v, value)
                                    If ServiceResult.IsBad(r) Then Return New DataValue(Nothing, r.StatusCode)
                                End If
                                Return New DataValue(New [Variant](Encode(value)), v.StatusCode, v.Timestamp) With {.ServerTimestamp = DateTime.UtcNow}
                            Case Attributes.DataType : value = v.DataType
                            Case Attributes.ValueRank : value = v.ValueRank
                            Case Attributes.ArrayDimensions : value = v.ArrayDimensions?.ToArray()
                            Case Attributes.AccessLevel : value = v.AccessLevel
                            Case Attributes.UserAccessLevel : value = v.UserAccessLevel
                            Case Attributes.MinimumSamplingInterval : value = v.MinimumSamplingInterval
                            Case Else : value = v.Historizing
                        End Select
                    Case Else
                        Return New DataValue(Nothing, StatusCodes.BadAttributeIdInvalid)
                End Select
                Return New DataValue(New [Variant](value), StatusCodes.Good) With {.ServerTimestamp = DateTime.UtcNow}
            End SyncLock
        End Function

        ''' <summary>Writes the Value attribute of a writable variable, converting it to the variable's type.</summary>
        Public Function Write(context As ISystemContext, nodeToWrite As WriteValue) As StatusCode
            Dim v As BaseVariableState = TryCast(FindNode(nodeToWrite.NodeId), BaseVariableState)
            If v Is Nothing Then Return If(FindNode(nodeToWrite.NodeId) Is Nothing, StatusCodes.BadNodeIdUnknown, StatusCodes.BadNotWritable)
            ' Only the Value attribute can be written here, and nodeToWrite.IndexRange is ignored,
            ' so the whole value is always replaced. The stack also writes other attributes that a
            ' node's WriteMask allows, and it writes just the given range.
            If nodeToWrite.AttributeId <> Attributes.Value Then Return StatusCodes.BadNotWritable
            If (v.AccessLevel And v.UserAccessLevel And AccessLevels.CurrentWrite) = 0 Then Return StatusCodes.BadNotWritable
            Dim value As Object = Decode(nodeToWrite.Value?.Value)
            Dim bt As BuiltInType = TypeInfo.GetBuiltInType(v.DataType, mServer.TypeTree)
            If value IsNot Nothing Then
                If bt = BuiltInType.ExtensionObject Then
                    If v.Value IsNot Nothing AndAlso value.GetType() IsNot v.Value.GetType() Then Return StatusCodes.BadTypeMismatch
                ElseIf bt <> BuiltInType.Null AndAlso bt < BuiltInType.DataValue Then
                    Dim isArray As Boolean = TypeOf value Is Array AndAlso Not TypeOf value Is Byte()
                    If isArray <> (v.ValueRank >= ValueRanks.OneOrMoreDimensions) AndAlso v.ValueRank <> ValueRanks.Any Then Return StatusCodes.BadTypeMismatch
                    Try
                        value = TypeInfo.Cast(value, bt)
                    Catch ex As Exception
                        Return StatusCodes.BadTypeMismatch
                    End Try
                End If
            End If
            SyncLock mLock
                If v.OnSimpleWriteValue IsNot Nothing Then
                    Dim r As ServiceResult = v.OnSimpleWriteValue(context, v, value)
                    If ServiceResult.IsBad(r) Then Return r.StatusCode
                End If
                v.Value = value
                v.StatusCode = StatusCodes.Good
            End SyncLock
            Return StatusCodes.Good
        End Function

        Public Function Browse(nodeToBrowse As BrowseDescription) As BrowseResult
            Dim result As New BrowseResult()
            Dim node As NodeState = FindNode(nodeToBrowse.NodeId)
            If node Is Nothing Then
                result.StatusCode = StatusCodes.BadNodeIdUnknown
                Return result
            End If
            Dim refs As New List(Of IReference)
            For Each c In node.GetChildren()
                refs.Add(New NodeStateReference(c.ReferenceTypeId, False, c.NodeId))
            Next
            Dim inst As BaseInstanceState = TryCast(node, BaseInstanceState)
            If inst IsNot Nothing Then
                If inst.Parent IsNot Nothing Then refs.Add(New NodeStateReference(inst.ReferenceTypeId, True, inst.Parent.NodeId))
                If Not NodeId.IsNull(inst.TypeDefinitionId) Then refs.Add(New NodeStateReference(ReferenceTypeIds.HasTypeDefinition, False, inst.TypeDefinitionId))
            End If
            Dim dt As DataTypeState = TryCast(node, DataTypeState)
            If dt IsNot Nothing AndAlso Not NodeId.IsNull(dt.SuperTypeId) Then refs.Add(New NodeStateReference(ReferenceTypeIds.HasSubtype, True, dt.SuperTypeId))
            refs.AddRange(node.GetReferences())

            ' ResultMask is ignored: every reference is returned with all its fields filled,
            ' whereas the stack fills only the fields the mask asks for.
            For Each r In refs
                If nodeToBrowse.BrowseDirection = BrowseDirection.Forward AndAlso r.IsInverse Then Continue For
                If nodeToBrowse.BrowseDirection = BrowseDirection.Inverse AndAlso Not r.IsInverse Then Continue For
                If Not NodeId.IsNull(nodeToBrowse.ReferenceTypeId) AndAlso r.ReferenceTypeId <> nodeToBrowse.ReferenceTypeId AndAlso
                   Not (nodeToBrowse.IncludeSubtypes AndAlso mServer.TypeTree.IsTypeOf(r.ReferenceTypeId, nodeToBrowse.ReferenceTypeId)) Then Continue For
                Dim target As NodeState = FindNode(CType(r.TargetId, NodeId))
                If target Is Nothing Then
                    ' type definitions are not nodes of this stand-in; the reference is still reported.
                    If r.ReferenceTypeId = ReferenceTypeIds.HasTypeDefinition Then result.References.Add(New ReferenceDescription With {
                        .ReferenceTypeId = r.ReferenceTypeId, .NodeId = r.TargetId, .NodeClass = If(node.NodeClass = NodeClass.Variable, NodeClass.VariableType, NodeClass.ObjectType)})
                    Continue For
                End If
                If nodeToBrowse.NodeClassMask <> 0UI AndAlso (nodeToBrowse.NodeClassMask And CUInt(target.NodeClass)) = 0UI Then Continue For
                Dim typeDef As NodeId = TryCast(target, BaseInstanceState)?.TypeDefinitionId
                result.References.Add(New ReferenceDescription With {.ReferenceTypeId = r.ReferenceTypeId, .IsForward = Not r.IsInverse,
                    .NodeId = target.NodeId, .BrowseName = target.BrowseName, .DisplayName = target.DisplayName, .NodeClass = target.NodeClass,
                    .TypeDefinition = If(NodeId.IsNull(typeDef), ExpandedNodeId.Null, New ExpandedNodeId(typeDef))})
            Next
            Return result
        End Function

        ''' <summary>Calls a method of an object: the inputs are checked against InputArguments and converted.</summary>
        Public Function [Call](context As ISystemContext, request As CallMethodRequest) As CallMethodResult
            Dim result As New CallMethodResult()
            Dim method As MethodState = TryCast(FindNode(request.MethodId), MethodState)
            If FindNode(request.ObjectId) Is Nothing Then
                result.StatusCode = StatusCodes.BadNodeIdUnknown
            ElseIf method Is Nothing OrElse method.OnCallMethod Is Nothing OrElse Not (method.Executable AndAlso method.UserExecutable) Then
                result.StatusCode = StatusCodes.BadMethodInvalid
            Else
                Dim inArgs As Argument() = If(TryCast(method.InputArguments?.Value, Argument()), New Argument() {})
                Dim outArgs As Argument() = If(TryCast(method.OutputArguments?.Value, Argument()), New Argument() {})
                Dim given As VariantCollection = If(request.InputArguments, New VariantCollection())
                If given.Count < inArgs.Length Then
                    result.StatusCode = StatusCodes.BadArgumentsMissing
                    Return result
                End If
                If given.Count > inArgs.Length Then
                    result.StatusCode = StatusCodes.BadInvalidArgument
                    Return result
                End If
                Dim inputs As New List(Of Object)
                For i As Integer = 0 To inArgs.Length - 1
                    Dim value As Object = Decode(given(i).Value)
                    Dim bt As BuiltInType = TypeInfo.GetBuiltInType(inArgs(i).DataType, mServer.TypeTree)
                    Dim status As StatusCode = StatusCodes.Good
                    If value IsNot Nothing AndAlso bt <> BuiltInType.Null AndAlso bt < BuiltInType.ExtensionObject Then
                        Try
                            value = TypeInfo.Cast(value, bt)
                        Catch ex As Exception
                            status = StatusCodes.BadTypeMismatch
                            result.StatusCode = StatusCodes.BadInvalidArgument
                        End Try
                    End If
                    result.InputArgumentResults.Add(status)
                    inputs.Add(value)
                Next
                If StatusCode.IsBad(result.StatusCode) Then Return result
                Dim outputs As New List(Of Object)(New Object(outArgs.Length - 1) {})
                Dim r As ServiceResult
                SyncLock mLock
                    r = method.OnCallMethod(context, method, inputs, outputs)
                End SyncLock
                result.StatusCode = If(r Is Nothing, New StatusCode(StatusCodes.Good), r.StatusCode)
                For Each o In outputs
                    result.OutputArguments.Add(New [Variant](Encode(o)))
                Next
            End If
            Return result
        End Function
    End Class

    ''' <summary>The standard nodes of namespace 0: the folders, the Server object and the data types.</summary>
    Friend Class CoreNodeManager
        Inherits CustomNodeManager2

        Friend Shared ReadOnly ReferenceSuperTypes As New Dictionary(Of NodeId, NodeId) From {
            {ReferenceTypeIds.NonHierarchicalReferences, ReferenceTypeIds.References}, {ReferenceTypeIds.HierarchicalReferences, ReferenceTypeIds.References},
            {ReferenceTypeIds.HasChild, ReferenceTypeIds.HierarchicalReferences}, {ReferenceTypeIds.Organizes, ReferenceTypeIds.HierarchicalReferences},
            {ReferenceTypeIds.HasEventSource, ReferenceTypeIds.HierarchicalReferences}, {ReferenceTypeIds.HasNotifier, ReferenceTypeIds.HasEventSource},
            {ReferenceTypeIds.Aggregates, ReferenceTypeIds.HasChild}, {ReferenceTypeIds.HasSubtype, ReferenceTypeIds.HasChild},
            {ReferenceTypeIds.HasComponent, ReferenceTypeIds.Aggregates}, {ReferenceTypeIds.HasProperty, ReferenceTypeIds.Aggregates},
            {ReferenceTypeIds.HasOrderedComponent, ReferenceTypeIds.HasComponent}, {ReferenceTypeIds.HasTypeDefinition, ReferenceTypeIds.NonHierarchicalReferences},
            {ReferenceTypeIds.HasModellingRule, ReferenceTypeIds.NonHierarchicalReferences}, {ReferenceTypeIds.HasEncoding, ReferenceTypeIds.NonHierarchicalReferences},
            {ReferenceTypeIds.HasDescription, ReferenceTypeIds.NonHierarchicalReferences}, {ReferenceTypeIds.GeneratesEvent, ReferenceTypeIds.NonHierarchicalReferences}}

        Private ReadOnly mConfiguration As ApplicationConfiguration

        Friend Sub New(server As IServerInternal, configuration As ApplicationConfiguration)
            MyBase.New(server, configuration, Namespaces.OpcUa)
            mConfiguration = configuration
        End Sub

        Private Shared Function Folder(parent As NodeState, id As NodeId, name As String) As FolderState
            Dim f As New FolderState(parent) With {.NodeId = id, .BrowseName = New QualifiedName(name), .DisplayName = New LocalizedText(name)}
            parent?.AddChild(f)
            Return f
        End Function

        Private Shared Function Variable(parent As NodeState, id As NodeId, name As String, dataType As NodeId, valueRank As Integer, read As NodeValueSimpleEventHandler) As BaseDataVariableState
            Dim v As New BaseDataVariableState(parent) With {.NodeId = id, .BrowseName = New QualifiedName(name), .DisplayName = New LocalizedText(name),
                .DataType = dataType, .ValueRank = valueRank, .OnSimpleReadValue = read}
            parent.AddChild(v)
            Return v
        End Function

        ''' <summary>
        ''' Namespace 0 holds only these folders, part of the Server object, data types 1 to 29,
        ''' Argument and ServerStatusDataType. The stack loads the full standard address space, so
        ''' other standard node ids give BadNodeIdUnknown here on Read and Browse.
        ''' </summary>
        Public Overrides Sub CreateAddressSpace(externalReferences As IDictionary(Of NodeId, IList(Of IReference)))
            Dim root As FolderState = Folder(Nothing, ObjectIds.RootFolder, "Root")
            Dim objects As FolderState = Folder(root, ObjectIds.ObjectsFolder, "Objects")
            Dim types As FolderState = Folder(root, ObjectIds.TypesFolder, "Types")
            Folder(root, ObjectIds.ViewsFolder, "Views")
            Dim dataTypes As FolderState = Folder(types, ObjectIds.DataTypesFolder, "DataTypes")

            Dim server As New BaseObjectState(objects) With {.NodeId = ObjectIds.Server, .BrowseName = New QualifiedName("Server"),
                .DisplayName = New LocalizedText("Server"), .TypeDefinitionId = ObjectTypeIds.ServerType, .ReferenceTypeId = ReferenceTypeIds.Organizes}
            objects.AddChild(server)
            Dim data As ServerInternalData = DirectCast(Me.Server, ServerInternalData)
            Variable(server, VariableIds.Server_ServerArray, "ServerArray", DataTypeIds.String, ValueRanks.OneDimension,
                     Function(c, n, ByRef v) Done(v, New String() {data.ServerUri}))
            Variable(server, VariableIds.Server_NamespaceArray, "NamespaceArray", DataTypeIds.String, ValueRanks.OneDimension,
                     Function(c, n, ByRef v) Done(v, data.NamespaceUris.ToArray()))
            Dim status As BaseDataVariableState = Variable(server, VariableIds.Server_ServerStatus, "ServerStatus", DataTypeIds.ServerStatusDataType, ValueRanks.Scalar,
                     Function(c, n, ByRef v) Done(v, New ServerStatusDataType With {.StartTime = data.StartTime, .CurrentTime = DateTime.UtcNow, .State = ServerState.Running}))
            status.TypeDefinitionId = VariableTypeIds.ServerStatusType
            Variable(status, VariableIds.Server_ServerStatus_StartTime, "StartTime", DataTypeIds.DateTime, ValueRanks.Scalar, Function(c, n, ByRef v) Done(v, data.StartTime))
            Variable(status, VariableIds.Server_ServerStatus_CurrentTime, "CurrentTime", DataTypeIds.DateTime, ValueRanks.Scalar, Function(c, n, ByRef v) Done(v, DateTime.UtcNow))
            Variable(status, VariableIds.Server_ServerStatus_State, "State", New NodeId(852UI), ValueRanks.Scalar, Function(c, n, ByRef v) Done(v, CInt(ServerState.Running)))

            ' data types: the built-in ones, then the structures this stand-in knows.
            Dim super As New Dictionary(Of Integer, Integer) From {{26, 24}, {27, 26}, {28, 26}, {22, 24}, {29, 24}, {10, 26}, {11, 26},
                {2, 27}, {4, 27}, {6, 27}, {8, 27}, {3, 28}, {5, 28}, {7, 28}, {9, 28}}
            For i As Integer = 1 To 29
                Dim name As String = If(i = 22, "Structure", If(i = 24, "BaseDataType", CType(i, BuiltInType).ToString()))
                Dim s As Integer = 0
                If Not super.TryGetValue(i, s) AndAlso i <> 24 Then s = 24
                AddDataType(dataTypes, DataType(dataTypes, New NodeId(CUInt(i)), name, If(s = 0, Nothing, New NodeId(CUInt(s)))))
            Next
            AddDataType(dataTypes, DataType(dataTypes, DataTypeIds.Argument, "Argument", DataTypeIds.Structure))
            AddDataType(dataTypes, DataType(dataTypes, DataTypeIds.ServerStatusDataType, "ServerStatusDataType", DataTypeIds.Structure))
            AddPredefinedNode(SystemContext, root)
        End Sub

        Private Sub AddDataType(folder As NodeState, d As DataTypeState)
            folder.AddReference(ReferenceTypeIds.Organizes, False, d.NodeId)
            AddPredefinedNode(SystemContext, d)
        End Sub

        Friend Shared Function DataType(parent As NodeState, id As NodeId, name As String, superType As NodeId) As DataTypeState
            Dim d As New DataTypeState With {.NodeId = id, .BrowseName = New QualifiedName(name, id.NamespaceIndex), .DisplayName = New LocalizedText(name), .SuperTypeId = superType}
            d.IsAbstract = id.NamespaceIndex = 0 AndAlso id.IdType = IdType.Numeric AndAlso {22UI, 24UI, 26UI, 27UI, 28UI, 29UI}.Contains(CUInt(id.Identifier))
            Return d
        End Function

        Private Shared Function Done(ByRef target As Object, value As Object) As ServiceResult
            target = value
            Return ServiceResult.Good
        End Function
    End Class

    ''' <summary>The server a client reaches at a port of this machine where no StandardServer was started.</summary>
    Friend Class DemoServer
        Inherits StandardServer

        Friend Shared Function CreateConfiguration(url As Uri) As ApplicationConfiguration
            Dim address As String = url.GetLeftPart(UriPartial.Path)
            If address.EndsWith("/discovery", StringComparison.OrdinalIgnoreCase) Then address = address.Substring(0, address.Length - 10)
            Dim sc As New ServerConfiguration()
            sc.BaseAddresses.Add(address.TrimEnd("/"c))
            sc.SecurityPolicies.Add(New ServerSecurityPolicy With {.SecurityMode = MessageSecurityMode.None, .SecurityPolicyUri = SecurityPolicies.None, .SecurityLevel = 0})
            sc.SecurityPolicies.Add(New ServerSecurityPolicy With {.SecurityMode = MessageSecurityMode.Sign, .SecurityPolicyUri = SecurityPolicies.Basic256Sha256, .SecurityLevel = 2})
            sc.SecurityPolicies.Add(New ServerSecurityPolicy With {.SecurityMode = MessageSecurityMode.SignAndEncrypt, .SecurityPolicyUri = SecurityPolicies.Basic256Sha256, .SecurityLevel = 3})
            sc.UserTokenPolicies.Add(New UserTokenPolicy(UserTokenType.Anonymous))
            sc.UserTokenPolicies.Add(New UserTokenPolicy(UserTokenType.UserName))
            Dim security As New SecurityConfiguration()
            security.ApplicationCertificate.Certificate = SelfSignedCertificate("CN=OPC UA stand-in demo server, DC=" & Utils.GetHostName())
            Return New ApplicationConfiguration With {.ApplicationName = "OPC UA stand-in demo server (port " & url.Port & ")",
                .ApplicationUri = "urn:" & Utils.GetHostName() & ":OpcUaStub:Demo:" & url.Port, .ProductUri = "urn:OpcUaStub",
                .ApplicationType = ApplicationType.Server, .ServerConfiguration = sc, .SecurityConfiguration = security}
        End Function

        ''' <summary>The certificate the secure endpoints show to clients (public part only), built with the
        ''' X509CertificateBuilder of Mono.Security, as Mono has no CertificateRequest.</summary>
        Private Shared Function SelfSignedCertificate(subject As String) As Security.Cryptography.X509Certificates.X509Certificate2
            Dim monoSecurity As Reflection.Assembly = Reflection.Assembly.Load("Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756")
            Using rsa As New Security.Cryptography.RSACryptoServiceProvider(2048)
                Dim builder As Object = Activator.CreateInstance(monoSecurity.GetType("Mono.Security.X509.X509CertificateBuilder"), CByte(3))
                builder.SerialNumber = Guid.NewGuid().ToByteArray() : builder.IssuerName = subject : builder.SubjectName = subject
                builder.NotBefore = DateTime.UtcNow.AddDays(-1) : builder.NotAfter = DateTime.UtcNow.AddYears(1)
                builder.SubjectPublicKey = rsa : builder.Hash = "SHA256"
                Return New Security.Cryptography.X509Certificates.X509Certificate2(CType(builder.Sign(rsa), Byte()))
            End Using
        End Function

        Protected Overrides Function CreateMasterNodeManager(server As IServerInternal, configuration As ApplicationConfiguration) As MasterNodeManager
            Return New MasterNodeManager(server, configuration, Nothing, New DemoNodeManager(server, configuration))
        End Function
    End Class

    ''' <summary>A structure the demo server holds in a variable (fields readable by reflection).</summary>
    <Runtime.Serialization.DataContract()>
    Friend Class SampleStructure
        Implements IEncodeable, ICloneable
        <Runtime.Serialization.DataMember()> Public Property Name As String
        <Runtime.Serialization.DataMember()> Public Property Value As Double
        <Runtime.Serialization.DataMember()> Public Property Values As Integer()
        Friend Shared TypeNodeId As New NodeId("SampleStructure", 2US)
        Public ReadOnly Property TypeId As ExpandedNodeId Implements IEncodeable.TypeId
            Get
                Return TypeNodeId
            End Get
        End Property
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New SampleStructure With {.Name = Name, .Value = Value, .Values = DirectCast(Values?.Clone(), Integer())}
        End Function
        Public Overrides Function ToString() As String
            Return "{" & Name & "|" & Value.ToString(Globalization.CultureInfo.InvariantCulture) & "}"
        End Function
    End Class

    ''' <summary>Demo nodes (ns=2): Objects/Demo with scalars, an array, a ByteString, a structure, a counter
    ''' that changes every second, writable variables, properties and the method Add(a, b).</summary>
    Friend Class DemoNodeManager
        Inherits CustomNodeManager2

        Private ReadOnly mStart As DateTime = DateTime.UtcNow

        Friend Sub New(server As IServerInternal, configuration As ApplicationConfiguration)
            MyBase.New(server, configuration, "urn:OpcUaStub:Demo")
        End Sub

        Private Function Var(parent As NodeState, name As String, dataType As NodeId, value As Object, writable As Boolean, Optional valueRank As Integer = ValueRanks.Scalar) As BaseDataVariableState
            Dim level As Byte = If(writable, AccessLevels.CurrentReadOrWrite, AccessLevels.CurrentRead)
            Dim v As New BaseDataVariableState(parent) With {.NodeId = New NodeId(parent.NodeId.Identifier.ToString() & "." & name, NamespaceIndex),
                .BrowseName = New QualifiedName(name, NamespaceIndex), .DisplayName = New LocalizedText(name), .DataType = dataType,
                .ValueRank = valueRank, .AccessLevel = level, .UserAccessLevel = level, .Value = value}
            parent.AddChild(v)
            Return v
        End Function

        Private Function Prop(parent As NodeState, name As String, dataType As NodeId, value As Object) As PropertyState
            Dim p As New PropertyState(parent) With {.NodeId = New NodeId(parent.NodeId.Identifier.ToString() & "." & name, NamespaceIndex),
                .BrowseName = New QualifiedName(name, NamespaceIndex), .DisplayName = New LocalizedText(name), .DataType = dataType, .Value = value}
            parent.AddChild(p)
            Return p
        End Function

        Public Overrides Sub CreateAddressSpace(externalReferences As IDictionary(Of NodeId, IList(Of IReference)))
            Dim demo As New FolderState(Nothing) With {.NodeId = New NodeId("Demo", NamespaceIndex), .BrowseName = New QualifiedName("Demo", NamespaceIndex),
                .DisplayName = New LocalizedText("Demo"), .Description = New LocalizedText("Variables and a method of the OPC UA stand-in")}
            demo.AddReference(ReferenceTypeIds.Organizes, True, ObjectIds.ObjectsFolder)
            AddExternalReference(ObjectIds.ObjectsFolder, ReferenceTypeIds.Organizes, False, demo.NodeId, externalReferences)

            Var(demo, "Boolean", DataTypeIds.Boolean, False, True)
            Var(demo, "Int32", DataTypeIds.Int32, 0, True)
            Dim dbl As BaseDataVariableState = Var(demo, "Double", DataTypeIds.Double, 0.0, True)
            Prop(dbl, "EngineeringUnits", DataTypeIds.String, "m/s")
            Prop(dbl, "EURange", DataTypeIds.Double, New Double() {0.0, 100.0}).ValueRank = ValueRanks.OneDimension
            Var(demo, "String", DataTypeIds.String, "Hello", True)
            Var(demo, "DateTime", DataTypeIds.DateTime, mStart, True)
            Var(demo, "ByteString", DataTypeIds.ByteString, New Byte() {1, 2, 3}, True)
            Var(demo, "Int32Array", DataTypeIds.Int32, New Integer() {1, 2, 3, 4, 5}, True, ValueRanks.OneDimension)
            Var(demo, "ReadOnlyString", DataTypeIds.String, "Read only", False)
            Dim counter As BaseDataVariableState = Var(demo, "Counter", DataTypeIds.UInt32, 0UI, False)
            counter.OnSimpleReadValue = AddressOf ReadCounter
            Prop(counter, "Period", DataTypeIds.Double, 1000.0)
            Var(demo, "Structure", SampleStructure.TypeNodeId, New SampleStructure With {.Name = "Sample", .Value = 1.5, .Values = {1, 2, 3}}, True)

            Dim add As New MethodState(demo) With {.NodeId = New NodeId("Demo.Add", NamespaceIndex), .BrowseName = New QualifiedName("Add", NamespaceIndex),
                .DisplayName = New LocalizedText("Add"), .OnCallMethod = AddressOf CallAdd}
            add.SetArguments({New Argument("a", DataTypeIds.Double, ValueRanks.Scalar, "First addend"), New Argument("b", DataTypeIds.Double, ValueRanks.Scalar, "Second addend")},
                             {New Argument("sum", DataTypeIds.Double, ValueRanks.Scalar, "a + b")})
            demo.AddChild(add)

            Dim structType As DataTypeState = CoreNodeManager.DataType(demo, SampleStructure.TypeNodeId, "SampleStructure", DataTypeIds.Structure)
            EncodeableFactory.GlobalFactory.AddEncodeableType(SampleStructure.TypeNodeId, GetType(SampleStructure))
            AddPredefinedNode(SystemContext, demo)
            AddPredefinedNode(SystemContext, structType)
        End Sub

        ''' <summary>Seconds since the server started; the stored value (and its timestamp) follow on each read.</summary>
        Private Function ReadCounter(context As ISystemContext, node As NodeState, ByRef value As Object) As ServiceResult
            Dim v As BaseVariableState = DirectCast(node, BaseVariableState)
            Dim n As UInteger = CUInt(Math.Floor((DateTime.UtcNow - mStart).TotalSeconds))
            If Not n.Equals(v.Value) Then v.Value = n
            value = n
            Return ServiceResult.Good
        End Function

        Private Function CallAdd(context As ISystemContext, method As MethodState, inputs As IList(Of Object), outputs As IList(Of Object)) As ServiceResult
            outputs(0) = CDbl(If(inputs(0), 0.0)) + CDbl(If(inputs(1), 0.0))
            Return ServiceResult.Good
        End Function
    End Class

End Namespace
