' Stand-in for the COM plumbing of an OPC DA / OPC AE COM server: connection points, string enumerators,
' task-memory out-arrays (which the client frees) and failing HRESULTs, shared by the server stand-ins here.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Landador.OPC

Namespace OpcServers

    Friend Module ComSupport

        Friend Const E_FAIL As Integer = &H80004005
        Friend Const E_INVALIDARG As Integer = &H80070057
        Friend Const CONNECT_E_NOCONNECTION As Integer = &H80040200

        ''' <summary>Fails the call with an HRESULT, as a COM server returns it (always a COMException).</summary>
        Friend Sub Fail(hr As Integer)
            Throw New COMException(UtilityOPC.IntegerToHex(hr), hr)
        End Sub

        ''' <summary>A zeroed task-memory block.</summary>
        Friend Function Block(size As Integer) As IntPtr
            Dim p As IntPtr = Marshal.AllocCoTaskMem(Math.Max(size, 1))
            Marshal.Copy(New Byte(Math.Max(size, 1) - 1) {}, 0, p, Math.Max(size, 1))
            Return p
        End Function

        Friend Function Int32s(values As IList(Of Integer)) As IntPtr
            Dim a As Integer() = values.ToArray
            Dim p As IntPtr = Block(a.Length * 4)
            Marshal.Copy(a, 0, p, a.Length)
            Return p
        End Function

        Friend Function Int16s(values As IList(Of Short)) As IntPtr
            Dim a As Short() = values.ToArray
            Dim p As IntPtr = Block(a.Length * 2)
            Marshal.Copy(a, 0, p, a.Length)
            Return p
        End Function

        ''' <summary>An array of LPWSTR, each string a block of its own (Nothing stays a null pointer).</summary>
        Friend Function Strings(values As IList(Of String)) As IntPtr
            Dim p As IntPtr = Block(values.Count * IntPtr.Size)
            For i As Integer = 0 To values.Count - 1
                If values(i) IsNot Nothing Then Marshal.WriteIntPtr(p, i * IntPtr.Size, Marshal.StringToCoTaskMemUni(values(i)))
            Next
            Return p
        End Function

        ''' <summary>An array of VARIANTs (16 bytes each in a 32-bit process, 24 in a 64-bit one); Nothing is VT_EMPTY.</summary>
        Friend Function Variants(values As IList(Of Object)) As IntPtr
            Dim p As IntPtr = Block(values.Count * UtilityOPC.VariantConstSize)
            For i As Integer = 0 To values.Count - 1
                If values(i) IsNot Nothing Then Marshal.GetNativeVariantForObject(values(i), IntPtr.Add(p, i * UtilityOPC.VariantConstSize))
            Next
            Return p
        End Function

        ''' <summary>A formatted structure or class copied to a new block; its strings become blocks of their own.</summary>
        Friend Function Struct(value As Object) As IntPtr
            Dim p As IntPtr = Block(Marshal.SizeOf(value))
            Marshal.StructureToPtr(value, p, False)
            Return p
        End Function

        ''' <summary>Converts a value to the type of a VARIANT type (VT_EMPTY keeps it); arrays element by element.</summary>
        Friend Function ConvertTo(value As Object, vt As VarEnum) As Object
            If vt = VarEnum.VT_EMPTY OrElse value Is Nothing Then Return value
            Dim t As Type = UtilityOPC.ConvertToSystemType(vt)
            If t Is Nothing Then Throw New InvalidCastException
            If t Is GetType(Object) OrElse t Is value.GetType Then Return value
            If t.IsArray Then
                Dim source As Array = DirectCast(value, Array)
                Dim result As Array = Array.CreateInstance(t.GetElementType, source.Length)
                For i As Integer = 0 To source.Length - 1
                    result.SetValue(ConvertTo(source.GetValue(i), UtilityOPC.ConvertToVarType(t.GetElementType)), i)
                Next
                Return result
            End If
            Return Convert.ChangeType(value, t, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The HRESULT a failed conversion gives: out of range or a type that doesn't fit.</summary>
        Friend Function ConversionError(ex As Exception) As Integer
            Return If(TypeOf ex Is OverflowException, OPCError.OPC_E_RANGE, OPCError.OPC_E_BADTYPE)
        End Function

        ''' <summary>The text of an HRESULT: the name of an OPC error, or the system's message.</summary>
        Friend Function ErrorString(hr As Integer) As String
            Return If([Enum].IsDefined(GetType(OPCError), hr), [Enum].GetName(GetType(OPCError), hr), New ComponentModel.Win32Exception(hr).Message)
        End Function

        ''' <summary>A name below a position of a dotted hierarchy ("" is the root).</summary>
        Friend Function Qualified(position As String, name As String) As String
            Return If(position = String.Empty, name, position & "." & name)
        End Function

        ''' <summary>Whether some of the dotted paths lie below this one.</summary>
        Friend Function IsBranch(paths As IEnumerable(Of String), path As String) As Boolean
            Return paths.Any(Function(k) k.StartsWith(path & "."))
        End Function

        ''' <summary>Names of the branches (or leaves) right below a position, from the dotted paths of the leaves.</summary>
        Friend Function Children(paths As IEnumerable(Of String), position As String, branches As Boolean) As IEnumerable(Of String)
            Dim prefix As String = Qualified(position, String.Empty)
            Return paths.Where(Function(k) k.StartsWith(prefix)).Select(Function(k) k.Substring(prefix.Length).Split("."c)).
                Where(Function(parts) (parts.Length > 1) = branches).Select(Function(parts) parts(0)).Distinct
        End Function

        ''' <summary>Names that match a filter (VB Like pattern; empty means all).</summary>
        Friend Function Matching(names As IEnumerable(Of String), filter As String) As String()
            Return names.Where(Function(n) String.IsNullOrEmpty(filter) OrElse n Like filter).ToArray
        End Function

    End Module

    ''' <summary>
    ''' What the DA and AE server objects share: IOPCCommon (locales, error strings, client name) and the
    ''' connection point for the client's IOPCShutdown (the server never shuts down on its own).
    ''' </summary>
    Public MustInherit Class ServerBase
        Implements Landador.OPC.Common.IOPCCommon, IConnectionPointContainer

        Private Shared ReadOnly sLocales As Integer() = {1033, 1040}
        Private mLocaleID As Integer = sLocales(0)
        Private mClientName As String
        Private ReadOnly mShutdown As ConnectionPoint

        Protected Sub New()
            mShutdown = New ConnectionPoint(GetType(Landador.OPC.Common.IOPCShutdown).GUID, Me)
        End Sub

        Public Sub SetLocaleID(dwLcid As Integer) Implements Landador.OPC.Common.IOPCCommon.SetLocaleID
            ' LOCALE_NEUTRAL, LOCALE_USER_DEFAULT and LOCALE_SYSTEM_DEFAULT stand for the server's default.
            If dwLcid = 0 OrElse dwLcid = &H400 OrElse dwLcid = &H800 Then dwLcid = sLocales(0)
            If Array.IndexOf(sLocales, dwLcid) < 0 Then Fail(E_INVALIDARG)
            mLocaleID = dwLcid
        End Sub

        Public Sub GetLocaleID(ByRef pdwLcid As Integer) Implements Landador.OPC.Common.IOPCCommon.GetLocaleID
            pdwLcid = mLocaleID
        End Sub

        Public Sub QueryAvailableLocaleIDs(ByRef pdwCount As Integer, ByRef pdwLcid As IntPtr) Implements Landador.OPC.Common.IOPCCommon.QueryAvailableLocaleIDs
            pdwCount = sLocales.Length
            pdwLcid = Int32s(sLocales)
        End Sub

        Public Sub GetErrorString(dwError As Integer, ByRef ppString As String) Implements Landador.OPC.Common.IOPCCommon.GetErrorString
            ppString = ErrorString(dwError)
        End Sub

        Public Sub SetClientName(szName As String) Implements Landador.OPC.Common.IOPCCommon.SetClientName
            mClientName = szName
        End Sub

        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            Throw New NotImplementedException
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            ppCP = ConnectionPoint.Find({mShutdown}, riid)
        End Sub

    End Class

    ''' <summary>IEnumString over a snapshot of names.</summary>
    Friend Class EnumString
        Implements IEnumString

        Private ReadOnly mNames As String()
        Private mPos As Integer

        Friend Sub New(names As String())
            mNames = names
        End Sub

        Public Function [Next](celt As Integer, rgelt() As String, pceltFetched As IntPtr) As Integer Implements IEnumString.Next
            Dim n As Integer = 0
            Do While n < celt AndAlso mPos < mNames.Length
                rgelt(n) = mNames(mPos)
                n += 1
                mPos += 1
            Loop
            If pceltFetched <> IntPtr.Zero Then Marshal.WriteInt32(pceltFetched, n)
            Return If(n = celt, 0, 1)
        End Function

        Public Function Skip(celt As Integer) As Integer Implements IEnumString.Skip
            Throw New NotImplementedException
        End Function

        Public Sub Reset() Implements IEnumString.Reset
            Throw New NotImplementedException
        End Sub

        Public Sub Clone(ByRef ppenum As IEnumString) Implements IEnumString.Clone
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>
    ''' A connection point of one outgoing interface: Advise keeps the sink under a new cookie, Unadvise
    ''' drops it. The owner calls the sinks it holds.
    ''' </summary>
    Friend Class ConnectionPoint
        Implements IConnectionPoint

        Private ReadOnly mIid As Guid
        Private ReadOnly mContainer As IConnectionPointContainer
        Private ReadOnly mSinks As New Dictionary(Of Integer, Object)
        Private mLastCookie As Integer

        Friend Sub New(iid As Guid, container As IConnectionPointContainer)
            mIid = iid
            mContainer = container
        End Sub

        Friend Function Sinks() As Object()
            SyncLock mSinks
                Return mSinks.Values.ToArray
            End SyncLock
        End Function

        Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements IConnectionPoint.GetConnectionInterface
            pIID = mIid
        End Sub

        Public Sub GetConnectionPointContainer(ByRef ppCPC As IConnectionPointContainer) Implements IConnectionPoint.GetConnectionPointContainer
            ppCPC = mContainer
        End Sub

        Public Sub Advise(pUnkSink As Object, ByRef pdwCookie As Integer) Implements IConnectionPoint.Advise
            SyncLock mSinks
                mLastCookie += 1
                mSinks.Add(mLastCookie, pUnkSink)
                pdwCookie = mLastCookie
            End SyncLock
        End Sub

        Public Sub Unadvise(dwCookie As Integer) Implements IConnectionPoint.Unadvise
            SyncLock mSinks
                If Not mSinks.Remove(dwCookie) Then Fail(CONNECT_E_NOCONNECTION)
            End SyncLock
        End Sub

        Public Sub EnumConnections(ByRef ppEnum As IEnumConnections) Implements IConnectionPoint.EnumConnections
            Throw New NotImplementedException
        End Sub

        ''' <summary>FindConnectionPoint of a container that holds these points.</summary>
        Friend Shared Function Find(points As ConnectionPoint(), riid As Guid) As IConnectionPoint
            For Each p As ConnectionPoint In points
                If p.mIid = riid Then Return p
            Next
            Fail(CONNECT_E_NOCONNECTION)
            Return Nothing
        End Function
    End Class

End Namespace
