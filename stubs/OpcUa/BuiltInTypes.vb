' Stand-in for the OPC Foundation UA .NET stack (Opc.Ua core): built-in data types (NodeId, ExpandedNodeId,
' QualifiedName, LocalizedText, StatusCode, Variant, DataValue, ExtensionObject, TypeInfo), enums and
' well-known ids. Written from the callers in this repository; not the real stack.
Imports System.Globalization
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Opc.Ua

    ''' <summary>
    ''' Defines the OPC UA value model that the other code builds on: node ids with their text forms
    ''' and ordering, qualified names and localized texts, 32-bit status codes with severity tests,
    ''' and the Variant, DataValue and ExtensionObject wrappers. TypeInfo connects these types. It
    ''' maps .NET types, DataType node ids and BuiltInType values onto one another, supplies
    ''' defaults and converts values, including element by element for arrays. NodeId and
    ''' ExpandedNodeId convert into each other and compare across the two types, and NamespaceTable
    ''' turns a namespace URI into the local index that ExpandedNodeId.ToNodeId needs. The
    ''' well-known id classes at the end hold a small selection of the standard numeric ids in
    ''' namespace 0.
    ''' </summary>
    Public Enum BuiltInType
        Null = 0
        [Boolean] = 1
        [SByte] = 2
        [Byte] = 3
        Int16 = 4
        UInt16 = 5
        Int32 = 6
        UInt32 = 7
        Int64 = 8
        UInt64 = 9
        Float = 10
        [Double] = 11
        [String] = 12
        DateTime = 13
        Guid = 14
        ByteString = 15
        XmlElement = 16
        NodeId = 17
        ExpandedNodeId = 18
        StatusCode = 19
        QualifiedName = 20
        LocalizedText = 21
        ExtensionObject = 22
        DataValue = 23
        [Variant] = 24
        DiagnosticInfo = 25
        Number = 26
        [Integer] = 27
        [UInteger] = 28
        Enumeration = 29
    End Enum

    Public Enum IdType
        Numeric = 0
        [String] = 1
        Guid = 2
        Opaque = 3
    End Enum

    <Flags()>
    Public Enum NodeClass
        Unspecified = 0
        [Object] = 1
        Variable = 2
        Method = 4
        ObjectType = 8
        VariableType = 16
        ReferenceType = 32
        DataType = 64
        View = 128
    End Enum

    Public Enum MessageSecurityMode
        Invalid = 0
        None = 1
        Sign = 2
        SignAndEncrypt = 3
    End Enum

    Public Enum UserTokenType
        Anonymous = 0
        UserName = 1
        Certificate = 2
        IssuedToken = 3
    End Enum

    Public Enum ApplicationType
        Server = 0
        Client = 1
        ClientAndServer = 2
        DiscoveryServer = 3
    End Enum

    Public Enum BrowseDirection
        Forward = 0
        Inverse = 1
        Both = 2
    End Enum

    <Flags()>
    Public Enum BrowseResultMask
        None = 0
        ReferenceTypeId = 1
        IsForward = 2
        NodeClass = 4
        BrowseName = 8
        DisplayName = 16
        TypeDefinition = 32
        All = 63
    End Enum

    Public Enum TimestampsToReturn
        Source = 0
        Server = 1
        Both = 2
        Neither = 3
    End Enum

    Public Enum ServerState
        Running = 0
        Failed = 1
        NoConfiguration = 2
        Suspended = 3
        Shutdown = 4
        Test = 5
        CommunicationFault = 6
        Unknown = 7
    End Enum

    Public Enum MonitoringMode
        Disabled = 0
        Sampling = 1
        Reporting = 2
    End Enum

    ''' <summary>Value ranks of a variable or argument.</summary>
    Public NotInheritable Class ValueRanks
        Public Const ScalarOrOneDimension As Integer = -3
        Public Const Any As Integer = -2
        Public Const Scalar As Integer = -1
        Public Const OneOrMoreDimensions As Integer = 0
        Public Const OneDimension As Integer = 1
        Public Const TwoDimensions As Integer = 2
    End Class

    ''' <summary>Structured values (the bodies of extension objects).</summary>
    Public Interface IEncodeable
        ''' <summary>
        ''' Here a body type only has to supply TypeId; the stack's IEncodeable also requires
        ''' BinaryEncodingId, XmlEncodingId, Encode, Decode and IsEqual.
        ''' </summary>
        ReadOnly Property TypeId As ExpandedNodeId
    End Interface

#Region "NodeId"
    ''' <summary>A node identifier: namespace index plus a numeric, string, guid or opaque identifier.</summary>
    Public Class NodeId
        Implements IComparable

        Public Shared ReadOnly Null As New NodeId()

        Public Sub New()
            IdType = IdType.Numeric
            Identifier = 0UI
        End Sub
        Public Sub New(value As UInteger)
            Me.New(value, 0US)
        End Sub
        Public Sub New(value As UInteger, namespaceIndex As UShort)
            Me.IdType = IdType.Numeric : Me.Identifier = value : Me.NamespaceIndex = namespaceIndex
        End Sub
        Public Sub New(value As String, namespaceIndex As UShort)
            Me.IdType = IdType.String : Me.Identifier = If(value, String.Empty) : Me.NamespaceIndex = namespaceIndex
        End Sub
        Public Sub New(value As Guid, namespaceIndex As UShort)
            Me.IdType = IdType.Guid : Me.Identifier = value : Me.NamespaceIndex = namespaceIndex
        End Sub
        Public Sub New(value As Byte(), namespaceIndex As UShort)
            Me.IdType = IdType.Opaque : Me.Identifier = If(value, New Byte() {}) : Me.NamespaceIndex = namespaceIndex
        End Sub
        Public Sub New(nodeId As NodeId)
            If nodeId Is Nothing Then nodeId = Null
            IdType = nodeId.IdType : Identifier = nodeId.Identifier : NamespaceIndex = nodeId.NamespaceIndex
        End Sub

        Public ReadOnly Property NamespaceIndex As UShort
        Public ReadOnly Property IdType As IdType
        Public ReadOnly Property Identifier As Object

        Public ReadOnly Property IsNullNodeId As Boolean
            Get
                Select Case IdType
                    Case IdType.Numeric : Return CUInt(Identifier) = 0UI
                    Case IdType.String : Return CStr(Identifier).Length = 0
                    Case IdType.Guid : Return DirectCast(Identifier, Guid) = Guid.Empty
                    Case Else : Return DirectCast(Identifier, Byte()).Length = 0
                End Select
            End Get
        End Property

        Public Shared Function IsNull(nodeId As NodeId) As Boolean
            Return nodeId Is Nothing OrElse nodeId.IsNullNodeId
        End Function
        Public Shared Function IsNull(nodeId As ExpandedNodeId) As Boolean
            Return nodeId Is Nothing OrElse nodeId.IsNull
        End Function

        ''' <summary>Text form: "i=85", "ns=2;s=Name", "ns=3;g=...", "ns=1;b=base64". Parse reads it back.</summary>
        Public Overrides Function ToString() As String
            Dim prefix As String = If(NamespaceIndex <> 0, "ns=" & NamespaceIndex.ToString(CultureInfo.InvariantCulture) & ";", "")
            Select Case IdType
                Case IdType.Numeric : Return prefix & "i=" & CUInt(Identifier).ToString(CultureInfo.InvariantCulture)
                Case IdType.String : Return prefix & "s=" & CStr(Identifier)
                Case IdType.Guid : Return prefix & "g=" & DirectCast(Identifier, Guid).ToString()
                Case Else : Return prefix & "b=" & Convert.ToBase64String(DirectCast(Identifier, Byte()))
            End Select
        End Function

        Public Shared Function Parse(text As String) As NodeId
            If String.IsNullOrEmpty(text) Then Return Null
            Dim ns As UShort = 0
            Dim rest As String = text
            If rest.StartsWith("ns=", StringComparison.Ordinal) Then
                Dim sc As Integer = rest.IndexOf(";"c)
                If sc < 0 Then Throw New ServiceResultException(StatusCodes.BadNodeIdInvalid, "Invalid NodeId: " & text)
                ns = UShort.Parse(rest.Substring(3, sc - 3), CultureInfo.InvariantCulture)
                rest = rest.Substring(sc + 1)
            End If
            If rest.Length >= 2 AndAlso rest(1) = "="c Then
                Dim body As String = rest.Substring(2)
                Select Case rest(0)
                    Case "i"c : Return New NodeId(UInteger.Parse(body, CultureInfo.InvariantCulture), ns)
                    Case "s"c : Return New NodeId(body, ns)
                    Case "g"c : Return New NodeId(New Guid(body), ns)
                    Case "b"c : Return New NodeId(Convert.FromBase64String(body), ns)
                End Select
            End If
            Throw New ServiceResultException(StatusCodes.BadNodeIdInvalid, "Invalid NodeId: " & text)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As NodeId = TryCast(obj, NodeId)
            If other Is Nothing Then
                Dim e As ExpandedNodeId = TryCast(obj, ExpandedNodeId)
                If e Is Nothing OrElse e.IsAbsolute Then Return obj Is Nothing AndAlso IsNullNodeId
                other = CType(e, NodeId)
            End If
            Return CompareTo(other) = 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            If IdType = IdType.Opaque Then Return Convert.ToBase64String(DirectCast(Identifier, Byte())).GetHashCode() Xor NamespaceIndex
            Return Identifier.GetHashCode() Xor (CInt(NamespaceIndex) << 16) Xor CInt(IdType)
        End Function

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim other As NodeId = TryCast(obj, NodeId)
            If other Is Nothing AndAlso TypeOf obj Is ExpandedNodeId Then other = CType(DirectCast(obj, ExpandedNodeId), NodeId)
            If other Is Nothing Then Return If(IsNullNodeId, 0, 1)
            If IsNullNodeId AndAlso other.IsNullNodeId Then Return 0
            If NamespaceIndex <> other.NamespaceIndex Then Return NamespaceIndex.CompareTo(other.NamespaceIndex)
            If IdType <> other.IdType Then Return IdType.CompareTo(other.IdType)
            Select Case IdType
                Case IdType.Numeric : Return CUInt(Identifier).CompareTo(CUInt(other.Identifier))
                Case IdType.String : Return String.CompareOrdinal(CStr(Identifier), CStr(other.Identifier))
                Case IdType.Guid : Return DirectCast(Identifier, Guid).CompareTo(DirectCast(other.Identifier, Guid))
                Case Else : Return String.CompareOrdinal(Convert.ToBase64String(DirectCast(Identifier, Byte())), Convert.ToBase64String(DirectCast(other.Identifier, Byte())))
            End Select
        End Function

        Public Shared Operator =(a As NodeId, b As NodeId) As Boolean
            If a Is Nothing Then Return IsNull(b)
            Return a.Equals(b)
        End Operator
        Public Shared Operator <>(a As NodeId, b As NodeId) As Boolean
            Return Not (a = b)
        End Operator
    End Class

    ''' <summary>A NodeId that may carry a namespace URI and server index instead of a local namespace index.</summary>
    Public Class ExpandedNodeId
        Implements IComparable

        Private ReadOnly mNodeId As NodeId

        Public Shared ReadOnly Null As New ExpandedNodeId()

        Public Sub New()
            mNodeId = NodeId.Null
        End Sub
        Public Sub New(nodeId As NodeId, Optional namespaceUri As String = Nothing, Optional serverIndex As UInteger = 0UI)
            mNodeId = If(nodeId, NodeId.Null)
            Me.NamespaceUri = namespaceUri
            Me.ServerIndex = serverIndex
        End Sub

        Public ReadOnly Property NamespaceIndex As UShort
            Get
                Return mNodeId.NamespaceIndex
            End Get
        End Property
        Public ReadOnly Property IdType As IdType
            Get
                Return mNodeId.IdType
            End Get
        End Property
        Public ReadOnly Property Identifier As Object
            Get
                Return mNodeId.Identifier
            End Get
        End Property
        Public ReadOnly Property NamespaceUri As String
        Public ReadOnly Property ServerIndex As UInteger
        ''' <summary>True when the id names its namespace by URI or lives on another server.</summary>
        Public ReadOnly Property IsAbsolute As Boolean
            Get
                Return Not String.IsNullOrEmpty(NamespaceUri) OrElse ServerIndex > 0
            End Get
        End Property
        Public ReadOnly Property IsNull As Boolean
            Get
                Return mNodeId.IsNullNodeId
            End Get
        End Property

        Public Shared Function ToNodeId(nodeId As ExpandedNodeId, namespaceTable As NamespaceTable) As NodeId
            If nodeId Is Nothing Then Return Nothing
            If nodeId.ServerIndex > 0 Then Return Nothing
            If String.IsNullOrEmpty(nodeId.NamespaceUri) Then Return nodeId.mNodeId
            Dim index As Integer = If(namespaceTable Is Nothing, -1, namespaceTable.GetIndex(nodeId.NamespaceUri))
            If index < 0 Then Return Nothing
            Return NodeIdWithNamespace(nodeId.mNodeId, CUShort(index))
        End Function

        Friend Shared Function NodeIdWithNamespace(id As NodeId, ns As UShort) As NodeId
            Select Case id.IdType
                Case IdType.Numeric : Return New NodeId(CUInt(id.Identifier), ns)
                Case IdType.String : Return New NodeId(CStr(id.Identifier), ns)
                Case IdType.Guid : Return New NodeId(DirectCast(id.Identifier, Guid), ns)
                Case Else : Return New NodeId(DirectCast(id.Identifier, Byte()), ns)
            End Select
        End Function

        Public Overrides Function ToString() As String
            Dim text As String = mNodeId.ToString()
            If Not String.IsNullOrEmpty(NamespaceUri) Then
                Dim sc As Integer = If(text.StartsWith("ns="), text.IndexOf(";"c) + 1, 0)
                text = "nsu=" & NamespaceUri & ";" & text.Substring(sc)
            End If
            If ServerIndex > 0 Then text = "svr=" & ServerIndex.ToString(CultureInfo.InvariantCulture) & ";" & text
            Return text
        End Function

        Public Shared Function Parse(text As String) As ExpandedNodeId
            If String.IsNullOrEmpty(text) Then Return Null
            Dim svr As UInteger = 0
            If text.StartsWith("svr=", StringComparison.Ordinal) Then
                Dim sc As Integer = text.IndexOf(";"c)
                svr = UInteger.Parse(text.Substring(4, sc - 4), CultureInfo.InvariantCulture)
                text = text.Substring(sc + 1)
            End If
            Dim uri As String = Nothing
            If text.StartsWith("nsu=", StringComparison.Ordinal) Then
                ' The URI may itself hold ';', so the identifier starts at the last "x=" part.
                Dim sc As Integer = text.LastIndexOf(";"c)
                uri = text.Substring(4, sc - 4)
                text = text.Substring(sc + 1)
            End If
            Return New ExpandedNodeId(NodeId.Parse(text), uri, svr)
        End Function

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim other As ExpandedNodeId = TryCast(obj, ExpandedNodeId)
            If other Is Nothing AndAlso TypeOf obj Is NodeId Then other = New ExpandedNodeId(DirectCast(obj, NodeId))
            If other Is Nothing Then Return If(IsNull, 0, 1)
            If ServerIndex <> other.ServerIndex Then Return ServerIndex.CompareTo(other.ServerIndex)
            Dim c As Integer = String.CompareOrdinal(If(NamespaceUri, ""), If(other.NamespaceUri, ""))
            If c <> 0 Then Return c
            Return mNodeId.CompareTo(other.mNodeId)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return IsNull
            If Not TypeOf obj Is ExpandedNodeId AndAlso Not TypeOf obj Is NodeId Then Return False
            Return CompareTo(obj) = 0
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return mNodeId.GetHashCode() Xor If(NamespaceUri, "").GetHashCode()
        End Function

        Public Shared Operator =(a As ExpandedNodeId, b As ExpandedNodeId) As Boolean
            If a Is Nothing Then Return b Is Nothing OrElse b.IsNull
            Return a.Equals(b)
        End Operator
        Public Shared Operator <>(a As ExpandedNodeId, b As ExpandedNodeId) As Boolean
            Return Not (a = b)
        End Operator
        Public Shared Widening Operator CType(value As NodeId) As ExpandedNodeId
            If value Is Nothing Then Return Nothing
            Return New ExpandedNodeId(value)
        End Operator
        ''' <summary>The local part of the id (the namespace URI, if any, is dropped).</summary>
        Public Shared Narrowing Operator CType(value As ExpandedNodeId) As NodeId
            If value Is Nothing Then Return Nothing
            Return value.mNodeId
        End Operator
    End Class

    ''' <summary>The namespace URIs of a server; the index of a URI is the NamespaceIndex of its NodeIds.</summary>
    Public Class NamespaceTable
        Private ReadOnly mUris As New List(Of String)
        Public Sub New()
            mUris.Add(Namespaces.OpcUa)
        End Sub
        Public Sub New(uris As IEnumerable(Of String))
            mUris.AddRange(uris)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                SyncLock mUris
                    Return mUris.Count
                End SyncLock
            End Get
        End Property
        Public Function GetIndex(uri As String) As Integer
            SyncLock mUris
                Return mUris.IndexOf(uri)
            End SyncLock
        End Function
        Public Function GetIndexOrAppend(uri As String) As UShort
            SyncLock mUris
                Dim i As Integer = mUris.IndexOf(uri)
                If i < 0 Then mUris.Add(uri) : i = mUris.Count - 1
                Return CUShort(i)
            End SyncLock
        End Function
        Public Function GetString(index As UInteger) As String
            SyncLock mUris
                Return If(index < mUris.Count, mUris(CInt(index)), Nothing)
            End SyncLock
        End Function
        Public Function ToArray() As String()
            SyncLock mUris
                Return mUris.ToArray()
            End SyncLock
        End Function
    End Class
#End Region

#Region "Names and texts"
    Public Class QualifiedName

        Public Shared ReadOnly Null As New QualifiedName()

        Public Sub New()
        End Sub
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Sub New(name As String, namespaceIndex As UShort)
            Me.Name = name : Me.NamespaceIndex = namespaceIndex
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property NamespaceIndex As UShort

        Public Shared Function IsNull(value As QualifiedName) As Boolean
            Return value Is Nothing OrElse String.IsNullOrEmpty(value.Name)
        End Function

        ''' <summary>"2:Name" for namespace 2, plain "Name" for namespace 0.</summary>
        Public Overrides Function ToString() As String
            If NamespaceIndex = 0 Then Return If(Name, String.Empty)
            Return NamespaceIndex.ToString(CultureInfo.InvariantCulture) & ":" & Name
        End Function

        Public Shared Function Parse(text As String) As QualifiedName
            If text Is Nothing Then Return Null
            Dim colon As Integer = text.IndexOf(":"c)
            Dim ns As UShort
            If colon > 0 AndAlso UShort.TryParse(text.Substring(0, colon), NumberStyles.None, CultureInfo.InvariantCulture, ns) Then
                Return New QualifiedName(text.Substring(colon + 1), ns)
            End If
            Return New QualifiedName(text)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As QualifiedName = TryCast(obj, QualifiedName)
            If other Is Nothing Then Return obj Is Nothing AndAlso IsNull(Me)
            Return other.NamespaceIndex = NamespaceIndex AndAlso String.Equals(If(other.Name, ""), If(Name, ""), StringComparison.Ordinal)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(Name, "").GetHashCode() Xor NamespaceIndex
        End Function
        Public Shared Operator =(a As QualifiedName, b As QualifiedName) As Boolean
            If a Is Nothing Then Return IsNull(b)
            Return a.Equals(b)
        End Operator
        Public Shared Operator <>(a As QualifiedName, b As QualifiedName) As Boolean
            Return Not (a = b)
        End Operator
        Public Shared Widening Operator CType(value As String) As QualifiedName
            Return New QualifiedName(value)
        End Operator
    End Class

    Public Class LocalizedText

        Public Shared ReadOnly Null As New LocalizedText(Nothing)

        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public Sub New(locale As String, text As String)
            Me.Locale = locale : Me.Text = text
        End Sub

        Public ReadOnly Property Locale As String
        Public ReadOnly Property Text As String

        Public Overrides Function ToString() As String
            Return If(Text, String.Empty)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As LocalizedText = TryCast(obj, LocalizedText)
            Return other IsNot Nothing AndAlso other.Text = Text AndAlso other.Locale = Locale
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(Text, "").GetHashCode()
        End Function
        Public Shared Widening Operator CType(value As String) As LocalizedText
            Return New LocalizedText(value)
        End Operator
    End Class
#End Region

#Region "Status codes"
    ''' <summary>A 32-bit status code; the top two bits give the severity (00 good, 01 uncertain, 10 bad).</summary>
    Public Structure StatusCode
        Implements IComparable

        Private mCode As UInteger

        Public Sub New(code As UInteger)
            mCode = code
        End Sub

        Public Property Code As UInteger
            Get
                Return mCode
            End Get
            Set(value As UInteger)
                mCode = value
            End Set
        End Property

        Public Shared Function IsGood(code As StatusCode) As Boolean
            Return (code.mCode And &HC0000000UI) = 0UI
        End Function
        Public Shared Function IsBad(code As StatusCode) As Boolean
            Return (code.mCode And &H80000000UI) <> 0UI
        End Function
        Public Shared Function IsUncertain(code As StatusCode) As Boolean
            Return (code.mCode And &HC0000000UI) = &H40000000UI
        End Function
        Public Shared Function IsNotBad(code As StatusCode) As Boolean
            Return Not IsBad(code)
        End Function
        Public Shared Function IsNotGood(code As StatusCode) As Boolean
            Return Not IsGood(code)
        End Function

        ''' <summary>The symbolic name ("Good", "BadNodeIdUnknown"), or the code in hex when it has none.</summary>
        Public Overrides Function ToString() As String
            Dim name As String = StatusCodes.GetBrowseName(mCode And &HFFFF0000UI)
            If String.IsNullOrEmpty(name) Then Return "0x" & mCode.ToString("X8", CultureInfo.InvariantCulture)
            Return name
        End Function

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf obj Is StatusCode Then Return mCode.CompareTo(DirectCast(obj, StatusCode).mCode)
            If TypeOf obj Is UInteger Then Return mCode.CompareTo(CUInt(obj))
            Return 1
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return CompareTo(obj) = 0
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return mCode.GetHashCode()
        End Function

        Public Shared Widening Operator CType(code As UInteger) As StatusCode
            Return New StatusCode(code)
        End Operator
        Public Shared Narrowing Operator CType(code As StatusCode) As UInteger
            Return code.mCode
        End Operator
        Public Shared Operator =(a As StatusCode, b As StatusCode) As Boolean
            Return a.mCode = b.mCode
        End Operator
        Public Shared Operator <>(a As StatusCode, b As StatusCode) As Boolean
            Return a.mCode <> b.mCode
        End Operator
        Public Shared Operator =(a As StatusCode, b As UInteger) As Boolean
            Return a.mCode = b
        End Operator
        Public Shared Operator <>(a As StatusCode, b As UInteger) As Boolean
            Return a.mCode <> b
        End Operator
    End Structure

    ''' <summary>Status code values defined by the OPC UA specification (part 4/6), the ones this suite meets.</summary>
    Public NotInheritable Class StatusCodes
        ''' <summary>
        ''' Only the codes declared in this class get a symbolic name from GetBrowseName and
        ''' StatusCode.ToString; every other code falls back to hex. The stack's StatusCodes class
        ''' declares every standard code.
        ''' </summary>
        Public Const Good As UInteger = &H0UI
        Public Const Uncertain As UInteger = &H40000000UI
        Public Const Bad As UInteger = &H80000000UI
        Public Const BadUnexpectedError As UInteger = &H80010000UI
        Public Const BadInternalError As UInteger = &H80020000UI
        Public Const BadCommunicationError As UInteger = &H80050000UI
        Public Const BadTimeout As UInteger = &H800A0000UI
        Public Const BadServiceUnsupported As UInteger = &H800B0000UI
        Public Const BadShutdown As UInteger = &H800C0000UI
        Public Const BadServerNotConnected As UInteger = &H800D0000UI
        Public Const BadServerHalted As UInteger = &H800E0000UI
        Public Const BadNothingToDo As UInteger = &H800F0000UI
        Public Const BadCertificateUntrusted As UInteger = &H801A0000UI
        Public Const BadUserAccessDenied As UInteger = &H801F0000UI
        Public Const BadIdentityTokenInvalid As UInteger = &H80200000UI
        Public Const BadIdentityTokenRejected As UInteger = &H80210000UI
        Public Const BadSessionIdInvalid As UInteger = &H80250000UI
        Public Const BadSessionClosed As UInteger = &H80260000UI
        Public Const BadSessionNotActivated As UInteger = &H80270000UI
        Public Const BadSubscriptionIdInvalid As UInteger = &H80280000UI
        Public Const BadNoCommunication As UInteger = &H80310000UI
        Public Const BadWaitingForInitialData As UInteger = &H80320000UI
        Public Const BadNodeIdInvalid As UInteger = &H80330000UI
        Public Const BadNodeIdUnknown As UInteger = &H80340000UI
        Public Const BadAttributeIdInvalid As UInteger = &H80350000UI
        Public Const BadIndexRangeInvalid As UInteger = &H80360000UI
        Public Const BadNotReadable As UInteger = &H803A0000UI
        Public Const BadNotWritable As UInteger = &H803B0000UI
        Public Const BadOutOfRange As UInteger = &H803C0000UI
        Public Const BadNotSupported As UInteger = &H803D0000UI
        Public Const BadNotFound As UInteger = &H803E0000UI
        Public Const BadMonitoredItemIdInvalid As UInteger = &H80420000UI
        Public Const BadContinuationPointInvalid As UInteger = &H804A0000UI
        Public Const BadTooManySessions As UInteger = &H80560000UI
        Public Const BadSecurityPolicyRejected As UInteger = &H80550000UI
        Public Const BadApplicationSignatureInvalid As UInteger = &H80580000UI
        Public Const BadTypeMismatch As UInteger = &H80740000UI
        Public Const BadMethodInvalid As UInteger = &H80750000UI
        Public Const BadArgumentsMissing As UInteger = &H80760000UI
        Public Const BadConfigurationError As UInteger = &H80890000UI
        Public Const BadNotConnected As UInteger = &H808A0000UI
        Public Const BadInvalidState As UInteger = &H80AF0000UI
        Public Const BadInvalidArgument As UInteger = &H80AB0000UI
        Public Const UncertainNoCommunicationLastUsableValue As UInteger = &H408F0000UI

        Private Shared sNames As Dictionary(Of UInteger, String)

        ''' <summary>The symbolic name of a code, or Nothing when the code is not one of the constants above.</summary>
        Public Shared Function GetBrowseName(code As UInteger) As String
            If sNames Is Nothing Then
                Dim names As New Dictionary(Of UInteger, String)
                For Each f In GetType(StatusCodes).GetFields()
                    If f.IsLiteral Then names(CUInt(f.GetValue(Nothing))) = f.Name
                Next
                sNames = names
            End If
            Dim name As String = Nothing
            sNames.TryGetValue(code, name)
            Return name
        End Function
    End Class
#End Region

#Region "Variant, DataValue, ExtensionObject"
    ''' <summary>A value with its built-in type and rank.</summary>
    Public Structure [Variant]

        Public Shared ReadOnly Null As [Variant]

        Public Sub New(value As Object)
            If TypeOf value Is [Variant] Then value = DirectCast(value, [Variant]).Value
            Me.Value = value
            TypeInfo = If(value Is Nothing, Nothing, Global.Opc.Ua.TypeInfo.Construct(value))
        End Sub
        Public Sub New(value As Object, typeInfo As TypeInfo)
            Me.Value = value : Me.TypeInfo = typeInfo
        End Sub

        Public ReadOnly Property Value As Object
        ''' <summary>Nothing for a null value.</summary>
        Public ReadOnly Property TypeInfo As TypeInfo

        Public Overrides Function ToString() As String
            Return Utils.ValueToString(Value)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is [Variant] Then Return Utils.IsEqual(Value, DirectCast(obj, [Variant]).Value)
            Return Utils.IsEqual(Value, obj)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(Value Is Nothing, 0, Value.GetHashCode())
        End Function
        Public Shared Operator =(a As [Variant], b As [Variant]) As Boolean
            Return Utils.IsEqual(a.Value, b.Value)
        End Operator
        Public Shared Operator <>(a As [Variant], b As [Variant]) As Boolean
            Return Not Utils.IsEqual(a.Value, b.Value)
        End Operator
    End Structure

    Public Class DataValue
        Public Sub New()
        End Sub
        Public Sub New(value As [Variant])
            WrappedValue = value
        End Sub
        Public Sub New(value As [Variant], statusCode As StatusCode)
            WrappedValue = value : Me.StatusCode = statusCode
        End Sub
        Public Sub New(value As [Variant], statusCode As StatusCode, sourceTimestamp As DateTime)
            WrappedValue = value : Me.StatusCode = statusCode : Me.SourceTimestamp = sourceTimestamp
        End Sub

        Public Property WrappedValue As [Variant]
        ''' <summary>The value itself; setting it wraps it in a new Variant.</summary>
        Public Property Value As Object
            Get
                Return WrappedValue.Value
            End Get
            Set(value As Object)
                WrappedValue = New [Variant](value)
            End Set
        End Property
        Public Property StatusCode As StatusCode
        Public Property SourceTimestamp As DateTime
        Public Property ServerTimestamp As DateTime
        Public Property SourcePicoseconds As UShort
        Public Property ServerPicoseconds As UShort

        Public Overrides Function ToString() As String
            Return WrappedValue.ToString()
        End Function
    End Class

    ''' <summary>A structured value; Body is the decoded structure (an IEncodeable).</summary>
    Public Class ExtensionObject
        Implements ICloneable

        Public Sub New()
        End Sub
        Public Sub New(body As Object)
            Me.Body = body
            Dim e As IEncodeable = TryCast(body, IEncodeable)
            If e IsNot Nothing Then TypeId = e.TypeId
        End Sub

        Public Property Body As Object
        Public Property TypeId As ExpandedNodeId = ExpandedNodeId.Null

        Public Function Clone() As Object Implements ICloneable.Clone
            Return New ExtensionObject(Utils.Clone(Body)) With {.TypeId = TypeId}
        End Function
        Public Overrides Function ToString() As String
            Return If(Body Is Nothing, "(null)", Body.ToString())
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As ExtensionObject = TryCast(obj, ExtensionObject)
            Return other IsNot Nothing AndAlso Utils.IsEqual(Body, other.Body)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(Body Is Nothing, 0, Body.GetHashCode())
        End Function
    End Class

    Public Class DiagnosticInfo
        Public Property AdditionalInfo As String
        Public Property InnerStatusCode As StatusCode
    End Class
#End Region

#Region "TypeInfo"
    ''' <summary>Built-in type and value rank of a value, with conversions between values and types.</summary>
    Public Class TypeInfo

        Public Shared ReadOnly Unknown As New TypeInfo(BuiltInType.Null, ValueRanks.Any)

        Public Sub New(builtInType As BuiltInType, valueRank As Integer)
            Me.BuiltInType = builtInType : Me.ValueRank = valueRank
        End Sub

        Public ReadOnly Property BuiltInType As BuiltInType
        Public ReadOnly Property ValueRank As Integer

        Public Overrides Function ToString() As String
            Return BuiltInType.ToString() & If(ValueRank >= 0, "[]", "")
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As TypeInfo = TryCast(obj, TypeInfo)
            Return other IsNot Nothing AndAlso other.BuiltInType = BuiltInType AndAlso other.ValueRank = ValueRank
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return CInt(BuiltInType) * 7 + ValueRank
        End Function

        ''' <summary>Type of a value: scalar (rank -1), one-dimensional array (1) or n-dimensional (n). Byte() is a scalar ByteString.</summary>
        Public Shared Function Construct(value As Object) As TypeInfo
            If value Is Nothing Then Return Unknown
            If TypeOf value Is [Variant] Then Return Construct(DirectCast(value, [Variant]).Value)
            Dim t As Type = value.GetType()
            If t Is GetType(Byte()) Then Return New TypeInfo(BuiltInType.ByteString, ValueRanks.Scalar)
            If t.IsArray Then
                Dim et As Type = t.GetElementType()
                Dim bt As BuiltInType = If(et Is GetType(Object), BuiltInType.Variant, GetBuiltInType(et))
                Return New TypeInfo(bt, t.GetArrayRank())
            End If
            Return New TypeInfo(GetBuiltInType(t), ValueRanks.Scalar)
        End Function

        Public Shared Function GetBuiltInType(systemType As Type) As BuiltInType
            If systemType Is Nothing Then Return BuiltInType.Null
            If systemType.IsEnum Then Return BuiltInType.Int32
            If systemType Is GetType(Byte()) Then Return BuiltInType.ByteString
            If GetType(IEncodeable).IsAssignableFrom(systemType) Then Return BuiltInType.ExtensionObject
            For bt As Integer = 1 To 25
                If GetSystemType(CType(bt, BuiltInType), ValueRanks.Scalar) Is systemType Then Return CType(bt, BuiltInType)
            Next
            Return BuiltInType.Null
        End Function

        ''' <summary>Built-in type of a DataType node id: the standard ids 1..29 directly, structures as ExtensionObject.</summary>
        Public Shared Function GetBuiltInType(datatypeId As NodeId, typeTree As ITypeTable) As BuiltInType
            If NodeId.IsNull(datatypeId) Then Return BuiltInType.Null
            If datatypeId.NamespaceIndex = 0 AndAlso datatypeId.IdType = IdType.Numeric Then
                Dim n As UInteger = CUInt(datatypeId.Identifier)
                If n = 29UI Then Return BuiltInType.Int32
                If n <= 28UI Then Return CType(n, BuiltInType)
            End If
            If typeTree IsNot Nothing Then
                Dim super As NodeId = typeTree.FindSuperType(datatypeId)
                If Not NodeId.IsNull(super) Then Return GetBuiltInType(super, typeTree)
            End If
            Return BuiltInType.Null
        End Function
        Public Shared Function GetBuiltInType(datatypeId As NodeId) As BuiltInType
            Return GetBuiltInType(datatypeId, Nothing)
        End Function

        ''' <summary>The .NET type of a built-in type; arrays for ranks 0 and above.</summary>
        Public Shared Function GetSystemType(builtInType As BuiltInType, valueRank As Integer) As Type
            Dim t As Type
            Select Case builtInType
                Case BuiltInType.Boolean : t = GetType(Boolean)
                Case BuiltInType.SByte : t = GetType(SByte)
                Case BuiltInType.Byte : t = GetType(Byte)
                Case BuiltInType.Int16 : t = GetType(Short)
                Case BuiltInType.UInt16 : t = GetType(UShort)
                Case BuiltInType.Int32, BuiltInType.Enumeration : t = GetType(Integer)
                Case BuiltInType.UInt32 : t = GetType(UInteger)
                Case BuiltInType.Int64 : t = GetType(Long)
                Case BuiltInType.UInt64 : t = GetType(ULong)
                Case BuiltInType.Float : t = GetType(Single)
                Case BuiltInType.Double : t = GetType(Double)
                Case BuiltInType.String : t = GetType(String)
                Case BuiltInType.DateTime : t = GetType(DateTime)
                Case BuiltInType.Guid : t = GetType(Guid)
                Case BuiltInType.ByteString : t = GetType(Byte())
                Case BuiltInType.XmlElement : t = GetType(XmlElement)
                Case BuiltInType.NodeId : t = GetType(NodeId)
                Case BuiltInType.ExpandedNodeId : t = GetType(ExpandedNodeId)
                Case BuiltInType.StatusCode : t = GetType(StatusCode)
                Case BuiltInType.QualifiedName : t = GetType(QualifiedName)
                Case BuiltInType.LocalizedText : t = GetType(LocalizedText)
                Case BuiltInType.ExtensionObject : t = GetType(ExtensionObject)
                Case BuiltInType.DataValue : t = GetType(DataValue)
                Case BuiltInType.Variant : t = GetType([Variant])
                Case BuiltInType.DiagnosticInfo : t = GetType(DiagnosticInfo)
                Case BuiltInType.Null : Return Nothing
                Case Else : t = GetType([Variant])
            End Select
            If valueRank <= ValueRanks.Scalar Then Return t
            Return If(valueRank <= 1, t.MakeArrayType(), t.MakeArrayType(valueRank))
        End Function

        Public Shared Function GetDefaultValue(builtInType As BuiltInType) As Object
            Select Case builtInType
                Case BuiltInType.Null, BuiltInType.String, BuiltInType.ByteString, BuiltInType.XmlElement,
                     BuiltInType.ExtensionObject, BuiltInType.DataValue, BuiltInType.DiagnosticInfo
                    Return Nothing
                Case BuiltInType.DateTime : Return DateTime.MinValue
                Case BuiltInType.Guid : Return Guid.Empty
                Case BuiltInType.NodeId : Return NodeId.Null
                Case BuiltInType.ExpandedNodeId : Return ExpandedNodeId.Null
                Case BuiltInType.StatusCode : Return New StatusCode(StatusCodes.Good)
                Case BuiltInType.QualifiedName : Return QualifiedName.Null
                Case BuiltInType.LocalizedText : Return LocalizedText.Null
                Case BuiltInType.Variant, BuiltInType.Number, BuiltInType.Integer, BuiltInType.UInteger : Return [Variant].Null
                Case Else : Return Activator.CreateInstance(GetSystemType(builtInType, ValueRanks.Scalar))
            End Select
        End Function

        ''' <summary>Default for a DataType id and rank: an empty array for array ranks, Nothing for structures.</summary>
        Public Shared Function GetDefaultValue(dataType As NodeId, valueRank As Integer, typeTree As ITypeTable) As Object
            Dim bt As BuiltInType = GetBuiltInType(dataType, typeTree)
            If bt = BuiltInType.Null OrElse bt = BuiltInType.ExtensionObject Then Return Nothing
            If valueRank >= ValueRanks.OneOrMoreDimensions Then Return Array.CreateInstance(GetSystemType(bt, ValueRanks.Scalar), 0)
            Return GetDefaultValue(bt)
        End Function

        Public Shared Function CreateArray(builtInType As BuiltInType, ParamArray dimensions As Integer()) As Array
            Return Array.CreateInstance(GetSystemType(builtInType, ValueRanks.Scalar), dimensions)
        End Function

        ''' <summary>Converts a value (or each element of an array) to the built-in type. Text is read in the invariant culture.</summary>
        Public Shared Function Cast(source As Object, targetType As BuiltInType) As Object
            If TypeOf source Is [Variant] Then source = DirectCast(source, [Variant]).Value
            If source Is Nothing Then Return Nothing
            If TypeOf source Is Array AndAlso Not (TypeOf source Is Byte() AndAlso targetType = BuiltInType.ByteString) Then
                Dim src As Array = DirectCast(source, Array)
                Dim lengths(src.Rank - 1) As Integer
                For d As Integer = 0 To src.Rank - 1
                    lengths(d) = src.GetLength(d)
                Next
                Dim dst As Array = Array.CreateInstance(GetSystemType(targetType, ValueRanks.Scalar), lengths)
                Dim flat As Integer = 0
                For Each element As Object In src
                    dst.SetValue(CastScalar(element, targetType), Utils.IndexOf(dst, flat))
                    flat += 1
                Next
                Return dst
            End If
            Return CastScalar(source, targetType)
        End Function

        Private Shared Function CastScalar(value As Object, bt As BuiltInType) As Object
            If value Is Nothing Then Return Nothing
            Dim target As Type = GetSystemType(bt, ValueRanks.Scalar)
            If target Is Nothing OrElse target.IsInstanceOfType(value) Then Return value
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim text As String = TryCast(value, String)
            Select Case bt
                Case BuiltInType.Variant : Return New [Variant](value)
                Case BuiltInType.String
                    If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("o", inv)
                    Return Convert.ToString(value, inv)
                Case BuiltInType.Boolean
                    If text IsNot Nothing Then
                        text = text.Trim()
                        If text = "1" Then Return True
                        If text = "0" Then Return False
                        Return Boolean.Parse(text)
                    End If
                Case BuiltInType.DateTime
                    If text IsNot Nothing Then Return DateTime.Parse(text, inv, DateTimeStyles.RoundtripKind)
                Case BuiltInType.Guid : Return New Guid(CStr(value))
                Case BuiltInType.ByteString : If text IsNot Nothing Then Return Convert.FromBase64String(text)
                Case BuiltInType.NodeId : Return NodeId.Parse(CStr(value))
                Case BuiltInType.ExpandedNodeId
                    If TypeOf value Is NodeId Then Return New ExpandedNodeId(DirectCast(value, NodeId))
                    Return ExpandedNodeId.Parse(CStr(value))
                Case BuiltInType.QualifiedName : Return QualifiedName.Parse(CStr(value))
                Case BuiltInType.LocalizedText : Return New LocalizedText(Convert.ToString(value, inv))
                Case BuiltInType.StatusCode
                    If TypeOf value Is IConvertible Then Return New StatusCode(Convert.ToUInt32(value, inv))
                Case BuiltInType.ExtensionObject
                    If TypeOf value Is IEncodeable Then Return New ExtensionObject(value)
            End Select
            If TypeOf value Is StatusCode Then value = DirectCast(value, StatusCode).Code
            If TypeOf value Is IConvertible AndAlso GetType(IConvertible).IsAssignableFrom(target) Then
                If text IsNot Nothing Then text = text.Trim()
                Return Convert.ChangeType(If(text, value), target, inv)
            End If
            Throw New InvalidCastException(String.Format(inv, "Cannot convert {0} to {1}.", value.GetType().Name, bt))
        End Function
    End Class
#End Region

#Region "Well-known ids"
    Public NotInheritable Class Namespaces
        Public Const OpcUa As String = "http://opcfoundation.org/UA/"
        Public Const OpcUaXsd As String = "http://opcfoundation.org/UA/2008/02/Types.xsd"
        Public Const OpcUaConfig As String = "http://opcfoundation.org/UA/SDK/Configuration.xsd"
    End Class

    Public NotInheritable Class ObjectIds
        Public Shared ReadOnly RootFolder As New NodeId(84UI)
        Public Shared ReadOnly ObjectsFolder As New NodeId(85UI)
        Public Shared ReadOnly TypesFolder As New NodeId(86UI)
        Public Shared ReadOnly ViewsFolder As New NodeId(87UI)
        Public Shared ReadOnly DataTypesFolder As New NodeId(90UI)
        Public Shared ReadOnly Server As New NodeId(2253UI)
    End Class

    Public NotInheritable Class VariableIds
        Public Shared ReadOnly Server_ServerArray As New NodeId(2254UI)
        Public Shared ReadOnly Server_NamespaceArray As New NodeId(2255UI)
        Public Shared ReadOnly Server_ServerStatus As New NodeId(2256UI)
        Public Shared ReadOnly Server_ServerStatus_StartTime As New NodeId(2257UI)
        Public Shared ReadOnly Server_ServerStatus_CurrentTime As New NodeId(2258UI)
        Public Shared ReadOnly Server_ServerStatus_State As New NodeId(2259UI)
    End Class

    Public NotInheritable Class ObjectTypeIds
        Public Shared ReadOnly BaseObjectType As New NodeId(58UI)
        Public Shared ReadOnly FolderType As New NodeId(61UI)
        Public Shared ReadOnly ServerType As New NodeId(2004UI)
    End Class

    Public NotInheritable Class VariableTypeIds
        Public Shared ReadOnly BaseVariableType As New NodeId(62UI)
        Public Shared ReadOnly BaseDataVariableType As New NodeId(63UI)
        Public Shared ReadOnly PropertyType As New NodeId(68UI)
        Public Shared ReadOnly ServerStatusType As New NodeId(2138UI)
    End Class

    Public NotInheritable Class ReferenceTypeIds
        Public Shared ReadOnly References As New NodeId(31UI)
        Public Shared ReadOnly NonHierarchicalReferences As New NodeId(32UI)
        Public Shared ReadOnly HierarchicalReferences As New NodeId(33UI)
        Public Shared ReadOnly HasChild As New NodeId(34UI)
        Public Shared ReadOnly Organizes As New NodeId(35UI)
        Public Shared ReadOnly HasEventSource As New NodeId(36UI)
        Public Shared ReadOnly HasModellingRule As New NodeId(37UI)
        Public Shared ReadOnly HasEncoding As New NodeId(38UI)
        Public Shared ReadOnly HasDescription As New NodeId(39UI)
        Public Shared ReadOnly HasTypeDefinition As New NodeId(40UI)
        Public Shared ReadOnly GeneratesEvent As New NodeId(41UI)
        Public Shared ReadOnly Aggregates As New NodeId(44UI)
        Public Shared ReadOnly HasSubtype As New NodeId(45UI)
        Public Shared ReadOnly HasProperty As New NodeId(46UI)
        Public Shared ReadOnly HasComponent As New NodeId(47UI)
        Public Shared ReadOnly HasNotifier As New NodeId(48UI)
        Public Shared ReadOnly HasOrderedComponent As New NodeId(49UI)
    End Class

    ''' <summary>DataType ids; for built-in types the identifier is the BuiltInType value.</summary>
    Public NotInheritable Class DataTypeIds
        Public Shared ReadOnly [Boolean] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(1UI)
        Public Shared ReadOnly [SByte] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(2UI)
        Public Shared ReadOnly [Byte] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(3UI)
        Public Shared ReadOnly Int16 As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(4UI)
        Public Shared ReadOnly UInt16 As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(5UI)
        Public Shared ReadOnly Int32 As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(6UI)
        Public Shared ReadOnly UInt32 As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(7UI)
        Public Shared ReadOnly Int64 As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(8UI)
        Public Shared ReadOnly UInt64 As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(9UI)
        Public Shared ReadOnly Float As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(10UI)
        Public Shared ReadOnly [Double] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(11UI)
        Public Shared ReadOnly [String] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(12UI)
        Public Shared ReadOnly DateTime As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(13UI)
        Public Shared ReadOnly Guid As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(14UI)
        Public Shared ReadOnly ByteString As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(15UI)
        Public Shared ReadOnly XmlElement As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(16UI)
        Public Shared ReadOnly NodeId As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(17UI)
        Public Shared ReadOnly ExpandedNodeId As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(18UI)
        Public Shared ReadOnly StatusCode As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(19UI)
        Public Shared ReadOnly QualifiedName As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(20UI)
        Public Shared ReadOnly LocalizedText As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(21UI)
        Public Shared ReadOnly [Structure] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(22UI)
        Public Shared ReadOnly DataValue As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(23UI)
        Public Shared ReadOnly BaseDataType As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(24UI)
        Public Shared ReadOnly DiagnosticInfo As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(25UI)
        Public Shared ReadOnly Number As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(26UI)
        Public Shared ReadOnly [Integer] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(27UI)
        Public Shared ReadOnly [UInteger] As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(28UI)
        Public Shared ReadOnly Enumeration As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(29UI)
        Public Shared ReadOnly Argument As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(296UI)
        Public Shared ReadOnly ServerStatusDataType As Global.Opc.Ua.NodeId = New Global.Opc.Ua.NodeId(862UI)
    End Class

    ''' <summary>Attribute ids (OPC UA part 6) with their names, types and ranks.</summary>
    Public NotInheritable Class Attributes
        Public Const NodeId As UInteger = 1
        Public Const NodeClass As UInteger = 2
        Public Const BrowseName As UInteger = 3
        Public Const DisplayName As UInteger = 4
        Public Const Description As UInteger = 5
        Public Const WriteMask As UInteger = 6
        Public Const UserWriteMask As UInteger = 7
        Public Const IsAbstract As UInteger = 8
        Public Const Symmetric As UInteger = 9
        Public Const InverseName As UInteger = 10
        Public Const ContainsNoLoops As UInteger = 11
        Public Const EventNotifier As UInteger = 12
        Public Const Value As UInteger = 13
        Public Const DataType As UInteger = 14
        Public Const ValueRank As UInteger = 15
        Public Const ArrayDimensions As UInteger = 16
        Public Const AccessLevel As UInteger = 17
        Public Const UserAccessLevel As UInteger = 18
        Public Const MinimumSamplingInterval As UInteger = 19
        Public Const Historizing As UInteger = 20
        Public Const Executable As UInteger = 21
        Public Const UserExecutable As UInteger = 22

        Private Shared ReadOnly sTypes As BuiltInType() = {
            BuiltInType.Null, BuiltInType.NodeId, BuiltInType.Int32, BuiltInType.QualifiedName, BuiltInType.LocalizedText,
            BuiltInType.LocalizedText, BuiltInType.UInt32, BuiltInType.UInt32, BuiltInType.Boolean, BuiltInType.Boolean,
            BuiltInType.LocalizedText, BuiltInType.Boolean, BuiltInType.Byte, BuiltInType.Variant, BuiltInType.NodeId,
            BuiltInType.Int32, BuiltInType.UInt32, BuiltInType.Byte, BuiltInType.Byte, BuiltInType.Double,
            BuiltInType.Boolean, BuiltInType.Boolean, BuiltInType.Boolean}

        Public Shared Function GetIdentifiers() As UInteger()
            Dim ids(21) As UInteger
            For i As Integer = 0 To 21
                ids(i) = CUInt(i + 1)
            Next
            Return ids
        End Function

        ''' <summary>
        ''' Ids above 22 are rejected here, and GetIdentifiers also stops at 22, whereas the stack
        ''' also defines later attributes such as DataTypeDefinition, RolePermissions and
        ''' AccessLevelEx.
        ''' </summary>
        Public Shared Function IsValid(attributeId As UInteger) As Boolean
            Return attributeId >= 1UI AndAlso attributeId <= 22UI
        End Function

        Public Shared Function GetBrowseName(attributeId As UInteger) As String
            For Each f In GetType(Attributes).GetFields()
                If f.IsLiteral AndAlso CUInt(f.GetValue(Nothing)) = attributeId Then Return f.Name
            Next
            Return String.Empty
        End Function

        Public Shared Function GetBuiltInType(attributeId As UInteger) As BuiltInType
            Return If(IsValid(attributeId), sTypes(CInt(attributeId)), BuiltInType.Null)
        End Function

        ''' <summary>ArrayDimensions is a one-dimensional array, every other attribute a scalar.</summary>
        Public Shared Function GetValueRank(attributeId As UInteger) As Integer
            Return If(attributeId = ArrayDimensions, ValueRanks.OneDimension, ValueRanks.Scalar)
        End Function
    End Class

    ''' <summary>Bits of the AccessLevel attribute.</summary>
    Public NotInheritable Class AccessLevels
        Public Const None As Byte = 0
        Public Const CurrentRead As Byte = 1
        Public Const CurrentWrite As Byte = 2
        Public Const CurrentReadOrWrite As Byte = 3
    End Class
#End Region

End Namespace
