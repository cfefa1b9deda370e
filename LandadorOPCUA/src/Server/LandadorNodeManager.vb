Imports Opc.Ua
Imports Opc.Ua.Server

Namespace Server
''' <summary>
''' The nodes of the LandadorServer: a folder under Objects, named after the application, with the
''' variables the host adds. A variable's name may hold the separator to place it in sub-folders:
''' with "." AddVariable("Line1.Speed", 0.0) makes the folder Line1 and the variable Speed, whose
''' NodeId is "ns=n;s=&lt;Application&gt;.Line1.Speed". Sessions browse, read and write them; who
''' may write is decided by LandadorServer.ValidateRequest.
''' </summary>
Public Class LandadorNodeManager
    Inherits CustomNodeManager2

    Public Sub New(ByVal server As IServerInternal, ByVal configuration As ApplicationConfiguration, ByVal landadorServer As LandadorServer, ByVal sep As Char)
        MyBase.New(server, configuration, String.Format("uri:{0}:{1}:nodes", landadorServer.CompanyWEB, landadorServer.ApplicationName))
        mServer = landadorServer
        mSep = sep
    End Sub

    ''' <summary>
    ''' The folder that holds the variables; Nothing until the server has started.
    ''' </summary>
    Public ReadOnly Property RootFolder() As FolderState
        Get
            Return mRoot
        End Get
    End Property

    Public Overrides Sub CreateAddressSpace(ByVal externalReferences As IDictionary(Of NodeId, IList(Of IReference)))
        SyncLock Lock
            Dim name As String = mServer.ApplicationName
            mRoot = New FolderState(Nothing) With {.NodeId = New NodeId(name, NamespaceIndex),
                .BrowseName = New QualifiedName(name, NamespaceIndex), .DisplayName = New LocalizedText(name)}
            mRoot.AddReference(ReferenceTypeIds.Organizes, True, ObjectIds.ObjectsFolder)
            AddExternalReference(ObjectIds.ObjectsFolder, ReferenceTypeIds.Organizes, False, mRoot.NodeId, externalReferences)
            AddPredefinedNode(SystemContext, mRoot)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a variable (sub-folders for the parts of the name before the last separator) with the
    ''' type of the value; an existing variable of that name gets the new value.
    ''' </summary>
    Public Function AddVariable(ByVal name As String, ByVal value As Object, Optional ByVal writable As Boolean = True) As BaseDataVariableState
        If mRoot Is Nothing Then Throw New InvalidOperationException("The server has not started.")
        Dim parts() As String = name.Split(mSep)
        SyncLock Lock
            Dim parent As NodeState = mRoot
            For i As Integer = 0 To parts.Length - 2
                Dim folder As NodeState = parent.FindChild(parts(i))
                If folder Is Nothing Then
                    folder = New FolderState(parent) With {.NodeId = childId(parent, parts(i)),
                        .BrowseName = New QualifiedName(parts(i), NamespaceIndex), .DisplayName = New LocalizedText(parts(i))}
                    parent.AddChild(DirectCast(folder, FolderState))
                End If
                parent = folder
            Next
            Dim leaf As String = parts(parts.Length - 1)
            Dim v As BaseDataVariableState = TryCast(parent.FindChild(leaf), BaseDataVariableState)
            If v Is Nothing Then
                Dim ti As TypeInfo = TypeInfo.Construct(value)
                Dim level As Byte = If(writable, AccessLevels.CurrentReadOrWrite, AccessLevels.CurrentRead)
                v = New BaseDataVariableState(parent) With {.NodeId = childId(parent, leaf),
                    .BrowseName = New QualifiedName(leaf, NamespaceIndex), .DisplayName = New LocalizedText(leaf),
                    .DataType = If(ti.BuiltInType = BuiltInType.Null, DataTypeIds.BaseDataType, New NodeId(CUInt(ti.BuiltInType))),
                    .ValueRank = If(ti.BuiltInType = BuiltInType.Null, ValueRanks.Any, ti.ValueRank),
                    .AccessLevel = level, .UserAccessLevel = level}
                parent.AddChild(v)
            End If
            v.Value = value
            Return v
        End SyncLock
    End Function

    Private Function childId(ByVal parent As NodeState, ByVal name As String) As NodeId
        Return New NodeId(parent.NodeId.Identifier.ToString() & mSep & name, NamespaceIndex)
    End Function

    Private ReadOnly mServer As LandadorServer
    Private ReadOnly mSep As Char
    Private mRoot As FolderState
End Class
End Namespace
