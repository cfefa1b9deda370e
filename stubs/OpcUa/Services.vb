' Stand-in for the OPC Foundation UA .NET stack (Opc.Ua core): service request/response structures, their
' collections, ServiceResult/ServiceResultException, user identities, endpoints, discovery and client base
' classes. Written from the callers in this repository; not the real stack.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Security.Cryptography.X509Certificates

Namespace Opc.Ua

#Region "Collections"
    Public Class StringCollection : Inherits List(Of String)
        Public Sub New()
        End Sub
        Public Sub New(items As IEnumerable(Of String))
            MyBase.New(items)
        End Sub
    End Class
    Public Class NodeIdCollection : Inherits List(Of NodeId) : End Class
    Public Class UInt32Collection : Inherits List(Of UInteger) : End Class
    Public Class ByteStringCollection : Inherits List(Of Byte()) : End Class
    Public Class ReadValueIdCollection : Inherits List(Of ReadValueId) : End Class
    Public Class DataValueCollection : Inherits List(Of DataValue) : End Class
    Public Class DiagnosticInfoCollection : Inherits List(Of DiagnosticInfo) : End Class
    Public Class StatusCodeCollection : Inherits List(Of StatusCode) : End Class
    Public Class WriteValueCollection : Inherits List(Of WriteValue) : End Class
    Public Class BrowseDescriptionCollection : Inherits List(Of BrowseDescription) : End Class
    Public Class BrowseResultCollection : Inherits List(Of BrowseResult) : End Class
    Public Class ReferenceDescriptionCollection : Inherits List(Of ReferenceDescription) : End Class
    Public Class CallMethodRequestCollection : Inherits List(Of CallMethodRequest) : End Class
    Public Class CallMethodResultCollection : Inherits List(Of CallMethodResult) : End Class
    Public Class VariantCollection : Inherits List(Of [Variant]) : End Class
    Public Class ApplicationDescriptionCollection : Inherits List(Of ApplicationDescription) : End Class
    Public Class EndpointDescriptionCollection : Inherits List(Of EndpointDescription) : End Class
    Public Class UserTokenPolicyCollection : Inherits List(Of UserTokenPolicy) : End Class
    Public Class ServerSecurityPolicyCollection : Inherits List(Of ServerSecurityPolicy) : End Class
    Public Class MonitoredItemNotificationCollection : Inherits List(Of MonitoredItemNotification) : End Class
#End Region

#Region "Service structures"
    Public Class RequestHeader
        Public Property AuthenticationToken As NodeId
        Public Property Timestamp As DateTime
        Public Property RequestHandle As UInteger
        Public Property TimeoutHint As UInteger
    End Class

    Public Class ResponseHeader
        Public Property Timestamp As DateTime = DateTime.UtcNow
        Public Property RequestHandle As UInteger
        Public Property ServiceResult As StatusCode
        Public Property StringTable As New StringCollection
    End Class

    Public Class ViewDescription
        Public Property ViewId As NodeId
    End Class

    Public Class ReadValueId
        Public Property NodeId As NodeId
        Public Property AttributeId As UInteger = Attributes.Value
        Public Property IndexRange As String
        Public Property DataEncoding As QualifiedName
        ''' <summary>Caller data carried with the request (not sent to the server).</summary>
        Public Property Handle As Object
    End Class

    Public Class WriteValue
        Public Property NodeId As NodeId
        Public Property AttributeId As UInteger = Attributes.Value
        Public Property IndexRange As String
        Public Property Value As New DataValue
        Public Property Handle As Object
    End Class

    Public Class BrowseDescription
        Public Property NodeId As NodeId
        Public Property BrowseDirection As BrowseDirection
        Public Property ReferenceTypeId As NodeId
        Public Property IncludeSubtypes As Boolean
        Public Property NodeClassMask As UInteger
        Public Property ResultMask As UInteger
        Public Property Handle As Object
    End Class

    Public Class BrowseResult
        Public Property StatusCode As StatusCode
        Public Property ContinuationPoint As Byte()
        Public Property References As New ReferenceDescriptionCollection
    End Class

    Public Class ReferenceDescription
        Public Property ReferenceTypeId As NodeId
        Public Property IsForward As Boolean = True
        Public Property NodeId As ExpandedNodeId = ExpandedNodeId.Null
        Public Property BrowseName As QualifiedName = QualifiedName.Null
        Public Property DisplayName As LocalizedText = LocalizedText.Null
        Public Property NodeClass As NodeClass
        Public Property TypeDefinition As ExpandedNodeId = ExpandedNodeId.Null
        Public Overrides Function ToString() As String
            If DisplayName IsNot Nothing AndAlso Not String.IsNullOrEmpty(DisplayName.Text) Then Return DisplayName.Text
            Return If(BrowseName Is Nothing, String.Empty, BrowseName.ToString())
        End Function
    End Class

    Public Class CallMethodRequest
        Public Property ObjectId As NodeId
        Public Property MethodId As NodeId
        Public Property InputArguments As New VariantCollection
    End Class

    Public Class CallMethodResult
        Public Property StatusCode As StatusCode
        Public Property InputArgumentResults As New StatusCodeCollection
        Public Property OutputArguments As New VariantCollection
    End Class

    ''' <summary>A method argument definition (the value of InputArguments / OutputArguments).</summary>
    <DataContract()>
    Public Class Argument
        Implements IEncodeable, ICloneable
        Public Sub New()
        End Sub
        Public Sub New(name As String, dataType As NodeId, valueRank As Integer, description As String)
            Me.Name = name : Me.DataType = dataType : Me.ValueRank = valueRank : Me.Description = New LocalizedText(description)
        End Sub
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property DataType As NodeId
        <DataMember()> Public Property ValueRank As Integer = ValueRanks.Scalar
        <DataMember()> Public Property ArrayDimensions As New UInt32Collection
        <DataMember()> Public Property Description As LocalizedText
        ''' <summary>Value entered or returned for this argument (client side only).</summary>
        Public Property Value As Object
        Public ReadOnly Property TypeId As ExpandedNodeId Implements IEncodeable.TypeId
            Get
                Return DataTypeIds.Argument
            End Get
        End Property
        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy gets a new empty ArrayDimensions and a Description rebuilt from the text
            ' alone, unlike the real generated Argument, whose clone copies every field.
            Return New Argument(Name, DataType, ValueRank, Description?.Text) With {.Value = Utils.Clone(Value)}
        End Function
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public MustInherit Class MonitoringFilter
        Implements ICloneable
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Public Class MonitoredItemNotification
        Implements IEncodeable
        Public Property ClientHandle As UInteger
        Public Property Value As DataValue
        Public ReadOnly Property TypeId As ExpandedNodeId Implements IEncodeable.TypeId
            Get
                Return New NodeId(806UI)
            End Get
        End Property
    End Class

    Public Class NotificationMessage
        Public Property SequenceNumber As UInteger
        Public Property PublishTime As DateTime
        Public Property NotificationData As New List(Of ExtensionObject)
    End Class

    <DataContract()>
    Public Class ServerStatusDataType
        Implements IEncodeable
        <DataMember()> Public Property StartTime As DateTime
        <DataMember()> Public Property CurrentTime As DateTime
        <DataMember()> Public Property State As ServerState
        Public ReadOnly Property TypeId As ExpandedNodeId Implements IEncodeable.TypeId
            Get
                Return DataTypeIds.ServerStatusDataType
            End Get
        End Property
    End Class

    Public Class SessionDiagnosticsDataType
        Public Property SessionId As NodeId
        Public Property SessionName As String
        Public Property ClientDescription As New ApplicationDescription
        Public Property EndpointUrl As String
        Public Property ClientConnectionTime As DateTime
        Public Property ClientLastContactTime As DateTime
    End Class

    Public Class SubscriptionDiagnosticsDataType
        Public Property SessionId As NodeId
        Public Property SubscriptionId As UInteger
        Public Property PublishingInterval As Double
        Public Property NextSequenceNumber As UInteger = 1
        Public Property MonitoredItemCount As UInteger
        Public Property DataChangeNotificationsCount As UInteger
    End Class
#End Region

#Region "Results"
    ''' <summary>A status code with a message; Nothing counts as Good.</summary>
    Public Class ServiceResult
        Public Shared ReadOnly Good As New ServiceResult(StatusCodes.Good)

        Public Sub New(code As StatusCode)
            StatusCode = code
        End Sub
        Public Sub New(code As StatusCode, message As String)
            StatusCode = code : LocalizedText = New LocalizedText(message)
        End Sub
        Public Sub New(exception As Exception, defaultCode As StatusCode, format As String, ParamArray args As Object())
            Dim sre As ServiceResultException = TryCast(exception, ServiceResultException)
            StatusCode = If(sre IsNot Nothing, New StatusCode(sre.StatusCode), defaultCode)
            LocalizedText = New LocalizedText(If(args Is Nothing OrElse args.Length = 0, format, String.Format(CultureInfo.InvariantCulture, format, args)))
            If exception IsNot Nothing Then AdditionalInfo = exception.Message
        End Sub

        Public ReadOnly Property StatusCode As StatusCode
        Public ReadOnly Property Code As UInteger
            Get
                Return StatusCode.Code
            End Get
        End Property
        Public ReadOnly Property LocalizedText As LocalizedText
        Public Property AdditionalInfo As String
        ''' <summary>The text given with the result, or the symbolic name of the code.</summary>
        Public ReadOnly Property Message As String
            Get
                If LocalizedText IsNot Nothing AndAlso Not String.IsNullOrEmpty(LocalizedText.Text) Then Return LocalizedText.Text
                Return StatusCode.ToString()
            End Get
        End Property

        Public Shared Function IsGood(result As ServiceResult) As Boolean
            Return result Is Nothing OrElse StatusCode.IsGood(result.StatusCode)
        End Function
        Public Shared Function IsBad(result As ServiceResult) As Boolean
            Return result IsNot Nothing AndAlso StatusCode.IsBad(result.StatusCode)
        End Function
        Public Shared Function IsNotBad(result As ServiceResult) As Boolean
            Return Not IsBad(result)
        End Function

        Public Overrides Function ToString() As String
            Dim text As String = StatusCode.ToString()
            If LocalizedText IsNot Nothing AndAlso Not String.IsNullOrEmpty(LocalizedText.Text) Then text &= " '" & LocalizedText.Text & "'"
            Return text
        End Function
    End Class

    Public Class ServiceResultException
        Inherits Exception

        Public Sub New()
            Me.New(New ServiceResult(StatusCodes.Bad))
        End Sub
        Public Sub New(code As StatusCode)
            Me.New(New ServiceResult(code))
        End Sub
        Public Sub New(code As StatusCode, message As String)
            Me.New(New ServiceResult(code, message))
        End Sub
        Public Sub New(result As ServiceResult)
            MyBase.New(If(result, ServiceResult.Good).Message)
            Me.Result = If(result, ServiceResult.Good)
        End Sub

        Public ReadOnly Property Result As ServiceResult
        Public ReadOnly Property StatusCode As UInteger
            Get
                Return Result.Code
            End Get
        End Property

        Public Shared Function Create(code As StatusCode, format As String, ParamArray args As Object()) As ServiceResultException
            Return New ServiceResultException(code, If(args Is Nothing OrElse args.Length = 0, format, String.Format(CultureInfo.InvariantCulture, format, args)))
        End Function
        ''' <summary>Builds the exception from a result code and the diagnostics returned with it.</summary>
        Public Shared Function Create(code As StatusCode, index As Integer, diagnosticInfos As DiagnosticInfoCollection, stringTable As IList(Of String)) As ServiceResultException
            Dim text As String = Nothing
            If diagnosticInfos IsNot Nothing AndAlso index >= 0 AndAlso index < diagnosticInfos.Count AndAlso diagnosticInfos(index) IsNot Nothing Then text = diagnosticInfos(index).AdditionalInfo
            Return New ServiceResultException(code, text)
        End Function
    End Class
#End Region

#Region "Identities"
    Public Class UserIdentityToken
        Public Property PolicyId As String
    End Class
    Public Class AnonymousIdentityToken : Inherits UserIdentityToken : End Class
    Public Class UserNameIdentityToken
        Inherits UserIdentityToken
        Public Property UserName As String
        Public Property DecryptedPassword As String
        Public Property EncryptionAlgorithm As String
    End Class
    Public Class X509IdentityToken
        Inherits UserIdentityToken
        Public Property Certificate As X509Certificate2
        Public Property CertificateData As Byte()
    End Class

    Public Interface IUserIdentity
        ReadOnly Property DisplayName As String
        ReadOnly Property TokenType As UserTokenType
        Function GetIdentityToken() As UserIdentityToken
    End Interface

    Public Class UserIdentity
        Implements IUserIdentity
        Private ReadOnly mToken As UserIdentityToken

        Public Sub New()
            mToken = New AnonymousIdentityToken()
        End Sub
        Public Sub New(userName As String, password As String)
            Me.New(New UserNameIdentityToken With {.UserName = userName, .DecryptedPassword = password})
        End Sub
        Public Sub New(certificate As X509Certificate2)
            Me.New(New X509IdentityToken With {.Certificate = certificate, .CertificateData = certificate?.RawData})
        End Sub
        Public Sub New(token As UserIdentityToken)
            mToken = If(token, New AnonymousIdentityToken())
        End Sub

        Public ReadOnly Property DisplayName As String Implements IUserIdentity.DisplayName
            Get
                If TypeOf mToken Is UserNameIdentityToken Then Return DirectCast(mToken, UserNameIdentityToken).UserName
                If TypeOf mToken Is X509IdentityToken Then Return DirectCast(mToken, X509IdentityToken).Certificate?.Subject
                Return "Anonymous"
            End Get
        End Property
        Public ReadOnly Property TokenType As UserTokenType Implements IUserIdentity.TokenType
            Get
                If TypeOf mToken Is UserNameIdentityToken Then Return UserTokenType.UserName
                If TypeOf mToken Is X509IdentityToken Then Return UserTokenType.Certificate
                Return UserTokenType.Anonymous
            End Get
        End Property
        Public Function GetIdentityToken() As UserIdentityToken Implements IUserIdentity.GetIdentityToken
            Return mToken
        End Function
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    Public Class UserTokenPolicy
        Public Sub New()
        End Sub
        Public Sub New(tokenType As UserTokenType)
            Me.TokenType = tokenType : PolicyId = tokenType.ToString()
        End Sub
        Public Property PolicyId As String
        Public Property TokenType As UserTokenType
        Public Property SecurityPolicyUri As String
    End Class
#End Region

#Region "Endpoints and discovery"
    Public Class ApplicationDescription
        Public Property ApplicationUri As String
        Public Property ProductUri As String
        Public Property ApplicationName As New LocalizedText(String.Empty)
        Public Property ApplicationType As ApplicationType
        Public Property DiscoveryUrls As New StringCollection
        Public Overrides Function ToString() As String
            Return ApplicationName?.Text
        End Function
    End Class

    Public Class EndpointDescription
        Public Sub New()
        End Sub
        Public Sub New(url As String)
            EndpointUrl = url
        End Sub
        Public Property EndpointUrl As String
        Public Property Server As New ApplicationDescription
        Public Property ServerCertificate As Byte()
        Public Property SecurityMode As MessageSecurityMode = MessageSecurityMode.None
        Public Property SecurityPolicyUri As String = SecurityPolicies.None
        Public Property UserIdentityTokens As New UserTokenPolicyCollection
        Public Property TransportProfileUri As String
        Public Property SecurityLevel As Byte
        Public Overrides Function ToString() As String
            Return EndpointUrl & " - " & SecurityMode.ToString() & " - " & SecurityPolicies.GetDisplayName(SecurityPolicyUri)
        End Function
    End Class

    Public Class ServerSecurityPolicy
        Public Property SecurityMode As MessageSecurityMode
        Public Property SecurityPolicyUri As String
        Public Property SecurityLevel As Byte
    End Class

    Public NotInheritable Class SecurityPolicies
        Public Const BaseUri As String = "http://opcfoundation.org/UA/SecurityPolicy#"
        Public Const None As String = BaseUri & "None"
        Public Const Basic128Rsa15 As String = BaseUri & "Basic128Rsa15"
        Public Const Basic256 As String = BaseUri & "Basic256"
        Public Const Basic256Sha256 As String = BaseUri & "Basic256Sha256"

        ''' <summary>"None", "Basic256"...: the part after '#'.</summary>
        Public Shared Function GetDisplayName(policyUri As String) As String
            If policyUri Is Nothing Then Return Nothing
            Return If(policyUri.StartsWith(BaseUri, StringComparison.Ordinal), policyUri.Substring(BaseUri.Length), Nothing)
        End Function
        Public Shared Function GetUri(displayName As String) As String
            For Each uri As String In {None, Basic128Rsa15, Basic256, Basic256Sha256}
                If String.Equals(GetDisplayName(uri), displayName, StringComparison.OrdinalIgnoreCase) OrElse uri = displayName Then Return uri
            Next
            Return Nothing
        End Function
    End Class

    Public Class EndpointConfiguration
        Public Property OperationTimeout As Integer = 120000
        Public Property MaxMessageSize As Integer = 4194304
        Public Property MaxStringLength As Integer = 1048576
        Public Property MaxArrayLength As Integer = 65535

        Public Shared Function Create() As EndpointConfiguration
            Return New EndpointConfiguration()
        End Function
        Public Shared Function Create(applicationConfiguration As ApplicationConfiguration) As EndpointConfiguration
            Dim c As New EndpointConfiguration()
            Dim q As TransportQuotas = applicationConfiguration?.TransportQuotas
            If q IsNot Nothing Then
                ' Only these four quotas are copied, while the real stack also copies values such
                ' as the channel and security-token lifetimes and the buffer and byte-string
                ' limits.
                c.OperationTimeout = q.OperationTimeout : c.MaxMessageSize = q.MaxMessageSize
                c.MaxStringLength = q.MaxStringLength : c.MaxArrayLength = q.MaxArrayLength
            End If
            Return c
        End Function
    End Class

    Public Class ConfiguredEndpoint
        ''' <summary>
        ''' The collection argument is dropped and never stored, unlike the real ConfiguredEndpoint,
        ''' which keeps the collection it belongs to.
        ''' </summary>
        Public Sub New(collection As Object, description As EndpointDescription, configuration As EndpointConfiguration)
            Me.Description = description : Me.Configuration = If(configuration, EndpointConfiguration.Create())
        End Sub
        Public ReadOnly Property Description As EndpointDescription
        Public ReadOnly Property Configuration As EndpointConfiguration
        Public ReadOnly Property EndpointUrl As Uri
            Get
                Return Utils.ParseUri(Description?.EndpointUrl)
            End Get
        End Property
    End Class

    ''' <summary>Asks the server listening at a URL for its endpoints or the servers it knows. Only servers of
    ''' this machine answer: StandardServers started in this process, or the stand-in's demo server.</summary>
    Public Class DiscoveryClient
        Implements IDisposable
        Private ReadOnly mUrl As Uri

        Private Sub New(url As Uri)
            mUrl = url
        End Sub
        Public Shared Function Create(discoveryUrl As Uri) As DiscoveryClient
            Return New DiscoveryClient(discoveryUrl)
        End Function
        ''' <summary>
        ''' The configuration argument is ignored, unlike the real stack, which uses it for the
        ''' channel's timeouts and message quotas.
        ''' </summary>
        Public Shared Function Create(discoveryUrl As Uri, configuration As EndpointConfiguration) As DiscoveryClient
            Return New DiscoveryClient(discoveryUrl)
        End Function

        ''' <summary>
        ''' The profileUris argument is ignored here and every endpoint of the in-process server is
        ''' returned, whereas in the real stack the list goes to the server, which filters the
        ''' endpoints by transport profile.
        ''' </summary>
        Public Function GetEndpoints(profileUris As StringCollection) As EndpointDescriptionCollection
            Return Global.Opc.Ua.Server.ServerRegistry.Find(mUrl.ToString(), True).GetEndpoints()
        End Function
        Public Function FindServers(serverUris As StringCollection) As ApplicationDescriptionCollection
            Return Global.Opc.Ua.Server.ServerRegistry.FindServers(mUrl)
        End Function
        Public Sub Close()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
#End Region

#Region "Client base classes"
    Public Class ClientBase
        Implements IDisposable

        ''' <summary>Throws when a response list does not hold one entry per request.</summary>
        Public Shared Sub ValidateResponse(response As IList, request As IList)
            If response Is Nothing OrElse request Is Nothing OrElse response.Count <> request.Count Then
                Throw New ServiceResultException(StatusCodes.BadUnexpectedError, "The server returned a list without the expected number of elements.")
            End If
        End Sub
        Public Shared Sub ValidateDiagnosticInfos(response As DiagnosticInfoCollection, request As IList)
            If response IsNot Nothing AndAlso response.Count > 0 AndAlso request IsNot Nothing AndAlso response.Count <> request.Count Then
                Throw New ServiceResultException(StatusCodes.BadUnexpectedError, "The server forgot to fill in the DiagnosticInfos array correctly.")
            End If
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The services a client session calls; the in-process server answers them.</summary>
    Public MustInherit Class SessionClient
        Inherits ClientBase

        Friend MustOverride Function Target() As Global.Opc.Ua.Server.StandardServer
        Friend MustOverride Function Header(requestHeader As RequestHeader) As RequestHeader

        Public Overridable Function Read(requestHeader As RequestHeader, maxAge As Double, timestampsToReturn As TimestampsToReturn, nodesToRead As ReadValueIdCollection, ByRef results As DataValueCollection, ByRef diagnosticInfos As DiagnosticInfoCollection) As ResponseHeader
            ' The maxAge argument is ignored and the server is asked directly, whereas a real
            ' server may answer from a cached value no older than maxAge.
            results = Target().ServiceRead(Header(requestHeader), nodesToRead, timestampsToReturn)
            diagnosticInfos = New DiagnosticInfoCollection()
            ' The returned header does not echo the request's RequestHandle and always has an
            ' empty diagnostics list, while a real server copies the handle back into the response
            ' header.
            Return New ResponseHeader()
        End Function
        Public Overridable Function Write(requestHeader As RequestHeader, nodesToWrite As WriteValueCollection, ByRef results As StatusCodeCollection, ByRef diagnosticInfos As DiagnosticInfoCollection) As ResponseHeader
            results = Target().ServiceWrite(Header(requestHeader), nodesToWrite)
            diagnosticInfos = New DiagnosticInfoCollection()
            Return New ResponseHeader()
        End Function
        Public Overridable Function Browse(requestHeader As RequestHeader, view As ViewDescription, requestedMaxReferencesPerNode As UInteger, nodesToBrowse As BrowseDescriptionCollection, ByRef results As BrowseResultCollection, ByRef diagnosticInfos As DiagnosticInfoCollection) As ResponseHeader
            ' The requestedMaxReferencesPerNode argument is ignored, so no result ever carries a
            ' continuation point, unlike a real server, which stops at that limit and hands back a
            ' continuation point.
            results = Target().ServiceBrowse(Header(requestHeader), view, nodesToBrowse)
            diagnosticInfos = New DiagnosticInfoCollection()
            Return New ResponseHeader()
        End Function
        ''' <summary>Browse returns every reference at once, so there is never a continuation point to follow.</summary>
        Public Overridable Function BrowseNext(requestHeader As RequestHeader, releaseContinuationPoints As Boolean, continuationPoints As ByteStringCollection, ByRef results As BrowseResultCollection, ByRef diagnosticInfos As DiagnosticInfoCollection) As ResponseHeader
            Target().ServiceRead(Header(requestHeader), New ReadValueIdCollection(), TimestampsToReturn.Neither)
            results = New BrowseResultCollection()
            ' The releaseContinuationPoints argument is ignored, and each point given gets
            ' BadContinuationPointInvalid, so an input of two points yields two failed results.
            For Each cp In If(continuationPoints, New ByteStringCollection())
                results.Add(New BrowseResult With {.StatusCode = StatusCodes.BadContinuationPointInvalid})
            Next
            diagnosticInfos = New DiagnosticInfoCollection()
            Return New ResponseHeader()
        End Function
        Public Overridable Function [Call](requestHeader As RequestHeader, methodsToCall As CallMethodRequestCollection, ByRef results As CallMethodResultCollection, ByRef diagnosticInfos As DiagnosticInfoCollection) As ResponseHeader
            results = Target().ServiceCall(Header(requestHeader), methodsToCall)
            diagnosticInfos = New DiagnosticInfoCollection()
            Return New ResponseHeader()
        End Function
    End Class

    Public MustInherit Class SessionClientBatched
        Inherits SessionClient
    End Class
#End Region

#Region "Nodes and types seen by a client"
    Public Interface INode
        ReadOnly Property NodeId As ExpandedNodeId
        ReadOnly Property NodeClass As NodeClass
        ReadOnly Property BrowseName As QualifiedName
        ReadOnly Property DisplayName As LocalizedText
        ReadOnly Property TypeDefinitionId As ExpandedNodeId
    End Interface

    Public Class Node
        Implements INode
        Public Property NodeId As NodeId
        Public Property NodeClass As NodeClass Implements INode.NodeClass
        Public Property BrowseName As QualifiedName Implements INode.BrowseName
        Public Property DisplayName As LocalizedText Implements INode.DisplayName
        Public Property Description As LocalizedText
        Public Property TypeDefinitionId As ExpandedNodeId = ExpandedNodeId.Null Implements INode.TypeDefinitionId
        Private ReadOnly Property INode_NodeId As ExpandedNodeId Implements INode.NodeId
            Get
                Return NodeId
            End Get
        End Property
        Public Overrides Function ToString() As String
            If DisplayName IsNot Nothing AndAlso Not String.IsNullOrEmpty(DisplayName.Text) Then Return DisplayName.Text
            Return If(BrowseName Is Nothing, NodeId?.ToString(), BrowseName.Name)
        End Function
    End Class

    Public Class VariableNode
        Inherits Node
        Public Property Value As [Variant]
        Public Property DataType As NodeId
        Public Property ValueRank As Integer
        Public Property AccessLevel As Byte
    End Class

    ''' <summary>Super types of reference types and data types.</summary>
    Public Interface ITypeTable
        Function FindSuperType(typeId As NodeId) As NodeId
        Function IsTypeOf(subTypeId As NodeId, superTypeId As NodeId) As Boolean
    End Interface

    Public Class TypeTable
        Implements ITypeTable
        Private ReadOnly mFindSuper As Func(Of NodeId, NodeId)

        Friend Sub New(findSuperType As Func(Of NodeId, NodeId))
            mFindSuper = findSuperType
        End Sub
        Public Function FindSuperType(typeId As NodeId) As NodeId Implements ITypeTable.FindSuperType
            Return mFindSuper(typeId)
        End Function
        Public Function IsTypeOf(subTypeId As NodeId, superTypeId As NodeId) As Boolean Implements ITypeTable.IsTypeOf
            Dim t As NodeId = subTypeId
            For depth As Integer = 0 To 32
                If NodeId.IsNull(t) Then Return False
                If t = superTypeId Then Return True
                t = mFindSuper(t)
            Next
            Return False
        End Function
    End Class

    ''' <summary>The .NET types of structured DataTypes, by DataType id.</summary>
    Public Class EncodeableFactory
        Public Shared ReadOnly GlobalFactory As New EncodeableFactory()
        Private ReadOnly mTypes As New Dictionary(Of ExpandedNodeId, Type)

        Public Sub AddEncodeableType(typeId As ExpandedNodeId, systemType As Type)
            SyncLock mTypes
                mTypes(typeId) = systemType
            End SyncLock
        End Sub
        Public Function GetSystemType(typeId As ExpandedNodeId) As Type
            If typeId Is Nothing Then Return Nothing
            SyncLock mTypes
                Dim t As Type = Nothing
                If mTypes.TryGetValue(typeId, t) Then Return t
            End SyncLock
            Return If(Me IsNot GlobalFactory, GlobalFactory.GetSystemType(typeId), Nothing)
        End Function
    End Class

    Public Class ServiceMessageContext
        Public Property Factory As New EncodeableFactory()
        Public Property NamespaceUris As New NamespaceTable()
    End Class
#End Region

End Namespace
