' Stand-in for the OPC Foundation UA .NET stack (Opc.Ua core): the node states a server's node managers
' build their address space from (folders, variables, properties, methods, data types). Written from the
' callers in this repository; not the real stack.
Namespace Opc.Ua

    ''' <summary>Who asks: the user and session of the request being served.</summary>
    Public Interface ISystemContext
        ReadOnly Property UserIdentity As IUserIdentity
        ReadOnly Property SessionId As NodeId
        ReadOnly Property NamespaceUris As NamespaceTable
    End Interface

    Public Class SystemContext
        Implements ISystemContext
        Public Property UserIdentity As IUserIdentity Implements ISystemContext.UserIdentity
        Public Property SessionId As NodeId Implements ISystemContext.SessionId
        Public Property NamespaceUris As NamespaceTable Implements ISystemContext.NamespaceUris
    End Class

    Public Interface IReference
        ReadOnly Property ReferenceTypeId As NodeId
        ReadOnly Property IsInverse As Boolean
        ReadOnly Property TargetId As ExpandedNodeId
    End Interface

    Public Class NodeStateReference
        Implements IReference
        Public Sub New(referenceTypeId As NodeId, isInverse As Boolean, targetId As ExpandedNodeId)
            Me.ReferenceTypeId = referenceTypeId : Me.IsInverse = isInverse : Me.TargetId = targetId
        End Sub
        Public ReadOnly Property ReferenceTypeId As NodeId Implements IReference.ReferenceTypeId
        Public ReadOnly Property IsInverse As Boolean Implements IReference.IsInverse
        Public ReadOnly Property TargetId As ExpandedNodeId Implements IReference.TargetId
    End Class

    ''' <summary>Called on a read (value holds the stored value and may be replaced) or on a write (value is
    ''' the new value). A bad result stops the operation with that status.</summary>
    Public Delegate Function NodeValueSimpleEventHandler(context As ISystemContext, node As NodeState, ByRef value As Object) As ServiceResult

    ''' <summary>Runs a method: inputArguments are already converted to the declared types; outputArguments
    ''' holds one slot per declared output.</summary>
    Public Delegate Function GenericMethodCalledEventHandler(context As ISystemContext, method As MethodState, inputArguments As IList(Of Object), outputArguments As IList(Of Object)) As ServiceResult

    ''' <summary>A node of a server's address space. Children are linked by their ReferenceTypeId; other
    ''' references are added with AddReference.</summary>
    Public MustInherit Class NodeState
        Private ReadOnly mChildren As New List(Of BaseInstanceState)
        Private ReadOnly mReferences As New List(Of IReference)

        Protected Sub New(nodeClass As NodeClass)
            Me.NodeClass = nodeClass
        End Sub

        Public ReadOnly Property NodeClass As NodeClass
        Public Property NodeId As NodeId
        Public Property BrowseName As QualifiedName
        Public Property DisplayName As LocalizedText
        Public Property Description As LocalizedText
        Public Property SymbolicName As String
        Public Property WriteMask As UInteger
        Public Property UserWriteMask As UInteger
        Public Property Handle As Object

        Public Sub AddChild(child As BaseInstanceState)
            child.Parent = Me
            SyncLock mChildren
                If Not mChildren.Contains(child) Then mChildren.Add(child)
            End SyncLock
        End Sub
        Public Sub RemoveChild(child As BaseInstanceState)
            SyncLock mChildren
                mChildren.Remove(child)
            End SyncLock
        End Sub
        Public Function GetChildren() As IList(Of BaseInstanceState)
            SyncLock mChildren
                Return mChildren.ToArray()
            End SyncLock
        End Function
        Public Function FindChild(browseName As String) As BaseInstanceState
            Return GetChildren().FirstOrDefault(Function(c) c.BrowseName IsNot Nothing AndAlso c.BrowseName.Name = browseName)
        End Function

        Public Sub AddReference(referenceTypeId As NodeId, isInverse As Boolean, targetId As ExpandedNodeId)
            SyncLock mReferences
                mReferences.Add(New NodeStateReference(referenceTypeId, isInverse, targetId))
            End SyncLock
        End Sub
        Public Function GetReferences() As IList(Of IReference)
            SyncLock mReferences
                Return mReferences.ToArray()
            End SyncLock
        End Function

        Public Overrides Function ToString() As String
            Return If(DisplayName?.Text, BrowseName?.Name)
        End Function
    End Class

    Public MustInherit Class BaseInstanceState
        Inherits NodeState
        Protected Sub New(nodeClass As NodeClass, parent As NodeState)
            MyBase.New(nodeClass)
            Me.Parent = parent
        End Sub
        Public Property Parent As NodeState
        Public Property ReferenceTypeId As NodeId = ReferenceTypeIds.HasComponent
        Public Property TypeDefinitionId As NodeId
    End Class

    Public Class BaseObjectState
        Inherits BaseInstanceState
        Public Sub New(parent As NodeState)
            MyBase.New(NodeClass.Object, parent)
            TypeDefinitionId = ObjectTypeIds.BaseObjectType
        End Sub
        Public Property EventNotifier As Byte
    End Class

    Public Class FolderState
        Inherits BaseObjectState
        Public Sub New(parent As NodeState)
            MyBase.New(parent)
            TypeDefinitionId = ObjectTypeIds.FolderType
            ReferenceTypeId = ReferenceTypeIds.Organizes
        End Sub
    End Class

    Public Class BaseVariableState
        Inherits BaseInstanceState
        Private mValue As Object

        Public Sub New(parent As NodeState)
            MyBase.New(NodeClass.Variable, parent)
            TypeDefinitionId = VariableTypeIds.BaseVariableType
        End Sub

        ''' <summary>Setting the value also stamps Timestamp with the current time.</summary>
        Public Property Value As Object
            Get
                Return mValue
            End Get
            Set(v As Object)
                mValue = v
                ' Every assignment overwrites Timestamp with the current UTC time, even when the
                ' new value equals the old one. In the OPC Foundation stack, assigning Value
                ' leaves Timestamp alone, and callers set Timestamp themselves.
                Timestamp = DateTime.UtcNow
            End Set
        End Property
        Public Property StatusCode As StatusCode
        Public Property Timestamp As DateTime = DateTime.UtcNow
        Public Property DataType As NodeId = DataTypeIds.BaseDataType
        Public Property ValueRank As Integer = ValueRanks.Scalar
        Public Property ArrayDimensions As IList(Of UInteger)
        Public Property AccessLevel As Byte = AccessLevels.CurrentRead
        Public Property UserAccessLevel As Byte = AccessLevels.CurrentRead
        Public Property MinimumSamplingInterval As Double
        Public Property Historizing As Boolean
        Public Property OnSimpleReadValue As NodeValueSimpleEventHandler
        Public Property OnSimpleWriteValue As NodeValueSimpleEventHandler
    End Class

    Public Class BaseDataVariableState
        Inherits BaseVariableState
        Public Sub New(parent As NodeState)
            MyBase.New(parent)
            TypeDefinitionId = VariableTypeIds.BaseDataVariableType
        End Sub
    End Class

    Public Class PropertyState
        Inherits BaseVariableState
        Public Sub New(parent As NodeState)
            MyBase.New(parent)
            TypeDefinitionId = VariableTypeIds.PropertyType
            ReferenceTypeId = ReferenceTypeIds.HasProperty
        End Sub
    End Class

    Public Class MethodState
        Inherits BaseInstanceState
        Public Sub New(parent As NodeState)
            MyBase.New(NodeClass.Method, parent)
        End Sub
        Public Property Executable As Boolean = True
        Public Property UserExecutable As Boolean = True
        Public Property OnCallMethod As GenericMethodCalledEventHandler

        ''' <summary>The InputArguments property (child named "InputArguments", value Argument()).</summary>
        Public ReadOnly Property InputArguments As PropertyState
            Get
                Return TryCast(FindChild("InputArguments"), PropertyState)
            End Get
        End Property
        Public ReadOnly Property OutputArguments As PropertyState
            Get
                Return TryCast(FindChild("OutputArguments"), PropertyState)
            End Get
        End Property

        ''' <summary>Adds the InputArguments / OutputArguments properties from the argument lists.</summary>
        Public Sub SetArguments(inputs As Argument(), outputs As Argument())
            For Each p In {New With {.Name = "InputArguments", .Args = inputs}, New With {.Name = "OutputArguments", .Args = outputs}}
                If p.Args Is Nothing Then Continue For
                AddChild(New PropertyState(Me) With {
                    .NodeId = New NodeId(NodeId.Identifier.ToString() & "." & p.Name, NodeId.NamespaceIndex),
                    .BrowseName = New QualifiedName(p.Name), .DisplayName = New LocalizedText(p.Name),
                    .DataType = DataTypeIds.Argument, .ValueRank = ValueRanks.OneDimension, .Value = p.Args})
            Next
        End Sub
    End Class

    Public Class DataTypeState
        Inherits NodeState
        Public Sub New()
            MyBase.New(NodeClass.DataType)
        End Sub
        Public Property SuperTypeId As NodeId
        Public Property IsAbstract As Boolean
    End Class

End Namespace
