Imports System.Runtime.InteropServices

Namespace OPC

    Public Class UtilityOPC

        ''' <summary>
        ''' Mask that keeps the base type bits of a VARTYPE and strips the array, vector and
        ''' by-reference flag bits above it; VarEnumBase and VarEnumToString rely on it.
        ''' </summary>
        Private Const VT_TYPEMASK As Integer = 4095
        Private Const VT_VECTOR As Integer = 4096
        Private Const VT_ARRAY As Integer = 8192
        Private Const VT_BYREF As Integer = 16384
        ''' <summary>
        ''' Value that VarEnumToString reports as an invalid data type before it looks at any flag.
        ''' </summary>
        Private Const VT_ILLEGAL As Integer = 65535

        ''' <summary>
        ''' Direct P/Invoke with no fallback, unlike VariantClear below, so a missing oleaut32
        ''' raises DllNotFoundException to the caller.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("oleaut32.dll")> _
        Friend Shared Sub VariantInit(ByVal addrofvariant As IntPtr)
        End Sub

        <System.Runtime.InteropServices.DllImport("oleaut32.dll", EntryPoint:="VariantClear")> _
        Private Shared Function nativeVariantClear(ByVal addrofvariant As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' VariantClear of oleaut32; where that library is missing (Mono on Linux) nothing is
        ''' released and 0 is returned.
        ''' </summary>
        Friend Shared Function VariantClear(ByVal addrofvariant As IntPtr) As Integer
            Try
                Return nativeVariantClear(addrofvariant)
            Catch ex As DllNotFoundException
                Return 0
            End Try
        End Function

#Region " GetServerHandle "
        ''' <summary>
        ''' Holds the highest handle issued or reported so far, shared across all callers.
        ''' </summary>
        Private Shared sHandleCount As Integer = 0
        ''' <summary>
        ''' Pre-increments, so the first handle handed out is 1.
        ''' </summary>
        Friend Shared Function GetServerHandle() As Integer
            sHandleCount += 1
            Return sHandleCount
        End Function

        ''' <summary>
        ''' Raises the counter to a handle obtained elsewhere, so that later GetServerHandle calls
        ''' return values above it. For example, with the counter at 3, a value of 10 makes the next
        ''' handle 11, while a value of 2 leaves the counter untouched.
        ''' </summary>
        Friend Shared Sub CheckServerHandle(ByVal value As Integer)
            If value > sHandleCount Then
                sHandleCount = value
            End If
        End Sub
#End Region

        Private Sub New()
            'do not allow instance creation
        End Sub

        ''' <summary>
        ''' Formats the two's-complement bits as eight hex digits: 255 gives 0x000000FF and -1 gives
        ''' 0xFFFFFFFF.
        ''' </summary>
        Public Shared Function IntegerToHex(ByVal i As Integer) As String
            Return "0x" & Hex(i).PadLeft(8, "0"c)
        End Function

        Public Shared Function VarEnumIsArray(ByVal v As VarEnum) As Boolean
            Return ((v And VarEnum.VT_ARRAY) <> 0)
        End Function

        ''' <summary>
        ''' Drops the flag bits; for example, VT_ARRAY Or VT_R8 gives VT_R8.
        ''' </summary>
        Public Shared Function VarEnumBase(ByVal v As VarEnum) As VarEnum
            Return v And VT_TYPEMASK
        End Function

#Region " VarEnumToString "
        ''' <summary>
        ''' Builds a readable name with the flag prefixes first, then the base type. Common scalar
        ''' codes are localized through a resource whose key is the enum name, and any other base
        ''' type prints its enum name without the VT_ prefix. For example, VT_ARRAY Or VT_I4 gives
        ''' "Array of " plus the resource text for VT_I4, and VT_CY gives "CY".
        ''' </summary>
        Public Shared Function VarEnumToString(ByVal v As VarEnum) As String
            Dim r As String = String.Empty
            ' Checked before the flags because this value has every flag bit set and would
            ' otherwise be described as array, by-ref and vector.
            If v = VT_ILLEGAL Then
                Return Risorse.TestiDLL.TipoDatoNonValido
            End If
            If ((v And VarEnum.VT_ARRAY) <> 0) Then
                r = r & "Array of "
            End If
            If ((v And VarEnum.VT_BYREF) <> 0) Then
                r = r & "By Ref " & Risorse.TestiDLL.Di & " "
            End If
            If ((v And VarEnum.VT_VECTOR) <> 0) Then
                r = r & "Vector " & Risorse.TestiDLL.Di & " "
            End If
            Dim vt As VarEnum = v And VT_TYPEMASK
            Select Case vt
                Case VarEnum.VT_I2, VarEnum.VT_I4, VarEnum.VT_R4, VarEnum.VT_R8, VarEnum.VT_DATE, VarEnum.VT_BSTR, VarEnum.VT_BOOL, VarEnum.VT_I1, VarEnum.VT_UI1, VarEnum.VT_UI2, VarEnum.VT_UI4, VarEnum.VT_I8, VarEnum.VT_UI8
                    r = r & Risorse.TestiDLL.ResourceManager.GetString(vt.ToString())
                Case Else
                    r = r & vt.ToString().Substring(3)
            End Select
            Return r
        End Function

        ''' <summary>
        ''' Overload for the Short type codes reported by OPC, as used for property 1 in
        ''' PropertyValueToString.
        ''' </summary>
        Public Shared Function VarEnumToString(ByVal td As Short) As String
            Return VarEnumToString(CType(td, VarEnum))
        End Function
#End Region

#Region " StringToSystemType "
        ''' <summary>
        ''' Parses one string into the .NET type matching vt using VB conversion rules, so invalid
        ''' or out-of-range text throws; for example, CByte of "300" overflows. VT_BSTR and
        ''' VT_VARIANT return the text unchanged. VT_EMPTY, and any code not listed here including
        ''' array codes, yields Nothing.
        ''' </summary>
        Public Shared Function StringToSystemType(ByVal s As String, ByVal vt As VarEnum) As Object
            If vt = VarEnum.VT_EMPTY Then
                Return Nothing
            ElseIf vt = VarEnum.VT_BOOL Then
                Return CBool(s)
            ElseIf vt = VarEnum.VT_BSTR Then
                Return s
            ElseIf vt = VarEnum.VT_VARIANT Then
                Return s
            ElseIf vt = VarEnum.VT_I1 Then
                Return CSByte(s)
            ElseIf vt = VarEnum.VT_UI1 Then
                Return CByte(s)
            ElseIf vt = VarEnum.VT_I2 Then
                Return CShort(s)
            ElseIf vt = VarEnum.VT_UI2 Then
                Return CUShort(s)
            ElseIf vt = VarEnum.VT_I4 Then
                Return CInt(s)
            ElseIf vt = VarEnum.VT_UI4 Then
                Return CUInt(s)
            ElseIf vt = VarEnum.VT_I8 Then
                Return CLng(s)
            ElseIf vt = VarEnum.VT_UI8 Then
                Return CULng(s)
            ElseIf vt = VarEnum.VT_R4 Then
                Return CSng(s)
            ElseIf vt = VarEnum.VT_R8 Then
                Return CDbl(s)
            ElseIf vt = VarEnum.VT_DECIMAL Then
                Return CDec(s)
            ElseIf vt = VarEnum.VT_FILETIME Then
                Return CDate(s)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Array counterpart of StringToSystemType: each element is converted by the same rule, and
        ''' one bad element aborts the whole call with its exception. An empty input gives an empty
        ''' typed array, since ret(L - 1) with L = 0 declares no elements. s must not be Nothing,
        ''' because its Length is read first.
        ''' </summary>
        Public Shared Function StringsToSystemType(ByVal s() As String, ByVal vt As VarEnum) As Object
            Dim i As Integer
            Dim L As Integer = s.Length
            If vt = VarEnum.VT_EMPTY Then
                Return Nothing
            ElseIf vt = VarEnum.VT_BOOL Then
                Dim ret(L - 1) As Boolean
                For i = 0 To L - 1
                    ret(i) = CBool(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_BSTR Then
                ' Returns the caller's own array rather than a copy, so later changes to it show
                ' through.
                Return s
            ElseIf vt = VarEnum.VT_VARIANT Then
                Return s
            ElseIf vt = VarEnum.VT_I1 Then
                Dim ret(L - 1) As SByte
                For i = 0 To L - 1
                    ret(i) = CSByte(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_UI1 Then
                Dim ret(L - 1) As Byte
                For i = 0 To L - 1
                    ret(i) = CByte(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_I2 Then
                Dim ret(L - 1) As Short
                For i = 0 To L - 1
                    ret(i) = CShort(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_UI2 Then
                Dim ret(L - 1) As UShort
                For i = 0 To L - 1
                    ret(i) = CUShort(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_I4 Then
                Dim ret(L - 1) As Integer
                For i = 0 To L - 1
                    ret(i) = CInt(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_UI4 Then
                Dim ret(L - 1) As UInteger
                For i = 0 To L - 1
                    ret(i) = CUInt(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_I8 Then
                Dim ret(L - 1) As Long
                For i = 0 To L - 1
                    ret(i) = CLng(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_UI8 Then
                Dim ret(L - 1) As ULong
                For i = 0 To L - 1
                    ret(i) = CULng(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_R4 Then
                Dim ret(L - 1) As Single
                For i = 0 To L - 1
                    ret(i) = CSng(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_R8 Then
                Dim ret(L - 1) As Double
                For i = 0 To L - 1
                    ret(i) = CDbl(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_DECIMAL Then
                Dim ret(L - 1) As Decimal
                For i = 0 To L - 1
                    ret(i) = CDec(s(i))
                Next
                Return ret
            ElseIf vt = VarEnum.VT_FILETIME Then
                Dim ret(L - 1) As DateTime
                For i = 0 To L - 1
                    ret(i) = CDate(s(i))
                Next
                Return ret
            End If
            Return Nothing
        End Function
#End Region

#Region " ConvertToSystemType "
        ''' <summary>
        ''' Maps a VARTYPE to the .NET type used for its values. Arrays match only as VT_ARRAY plus
        ''' a base type, without the by-ref or vector flags. Unlisted codes, VT_EMPTY included, give
        ''' Nothing.
        ''' </summary>
        Public Shared Function ConvertToSystemType(ByVal input As VarEnum) As Type
            Select Case input
                Case VarEnum.VT_VARIANT
                    Return GetType(Object)
                Case VarEnum.VT_EMPTY
                    Return Nothing
                Case VarEnum.VT_I1
                    Return GetType(SByte)
                Case VarEnum.VT_UI1
                    Return GetType(Byte)
                Case VarEnum.VT_I2
                    Return GetType(Short)
                Case VarEnum.VT_UI2
                    Return GetType(UInt16)
                Case VarEnum.VT_I4
                    Return GetType(Int32)
                Case VarEnum.VT_UI4
                    Return GetType(UInt32)
                Case VarEnum.VT_I8
                    Return GetType(Long)
                Case VarEnum.VT_UI8
                    Return GetType(UInt64)
                Case VarEnum.VT_R4
                    Return GetType(Single)
                Case VarEnum.VT_R8
                    Return GetType(Double)
                Case VarEnum.VT_DECIMAL
                    Return GetType(Decimal)
                Case VarEnum.VT_BOOL
                    Return GetType(Boolean)
                ' VT_DATE and VT_FILETIME both map to DateTime, so ConvertToVarType cannot tell
                ' them apart and returns VT_FILETIME for DateTime.
                Case VarEnum.VT_DATE
                    Return GetType(DateTime)
                Case VarEnum.VT_FILETIME
                    Return GetType(DateTime)
                Case VarEnum.VT_BSTR
                    Return GetType(String)
                Case VarEnum.VT_ARRAY Or VarEnum.VT_I1
                    Return GetType(SByte())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_UI1
                    Return GetType(Byte())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_I2
                    Return GetType(Short())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_UI2
                    Return GetType(UInt16())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_I4
                    Return GetType(Int32())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_UI4
                    Return GetType(UInt32())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_I8
                    Return GetType(Int64())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_UI8
                    Return GetType(UInt64())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_R4
                    Return GetType(Single())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_R8
                    Return GetType(Double())
                ' Currency arrays also map to Decimal(), while a scalar VT_CY falls through to
                ' Nothing.
                Case VarEnum.VT_ARRAY Or VarEnum.VT_CY, VarEnum.VT_ARRAY Or VarEnum.VT_DECIMAL
                    Return GetType(Decimal())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_BOOL
                    Return GetType(Boolean())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_DATE
                    Return GetType(DateTime())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_BSTR
                    Return GetType(String())
                Case VarEnum.VT_ARRAY Or VarEnum.VT_VARIANT
                    Return GetType(Object())
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Reverse mapping for scalar types only. Types are compared by identity, so array types,
        ''' unlisted types and Nothing all give VT_EMPTY.
        ''' </summary>
        Public Shared Function ConvertToVarType(ByVal st As Type) As VarEnum
            If st IsNot Nothing Then
                If st Is GetType(Boolean) Then
                    Return VarEnum.VT_BOOL
                ElseIf st Is GetType(String) Then
                    Return VarEnum.VT_BSTR
                ElseIf st Is GetType(Object) Then 'variant (VT_VARIANT)
                    Return VarEnum.VT_VARIANT
                ElseIf st Is GetType(SByte) Then
                    Return VarEnum.VT_I1
                ElseIf st Is GetType(Byte) Then
                    Return VarEnum.VT_UI1
                ElseIf st Is GetType(Short) Then
                    Return VarEnum.VT_I2
                ElseIf st Is GetType(UInt16) Then
                    Return VarEnum.VT_UI2
                ElseIf st Is GetType(Int32) Then
                    Return VarEnum.VT_I4
                ElseIf st Is GetType(UInt32) Then
                    Return VarEnum.VT_UI4
                ElseIf st Is GetType(Long) Then
                    Return VarEnum.VT_I8
                ElseIf st Is GetType(ULong) Then
                    Return VarEnum.VT_UI8
                ElseIf st Is GetType(Single) Then
                    Return VarEnum.VT_R4
                ElseIf st Is GetType(Double) Then
                    Return VarEnum.VT_R8
                ElseIf st Is GetType(Decimal) Then
                    Return VarEnum.VT_DECIMAL
                ElseIf st Is GetType(DateTime) Then
                    Return VarEnum.VT_FILETIME
                ElseIf st Is GetType(TimeSpan) Then
                    Return VarEnum.VT_FILETIME
                End If
            End If
            Return VarEnum.VT_EMPTY
        End Function
#End Region

        ''' <summary>
        ''' Any nonzero code throws, so positive success codes such as S_FALSE (1) are handled here
        ''' as failures too; IsOPCError applies the same test without throwing.
        ''' </summary>
        Public Shared Sub OPCErrorCheck(ByVal errorCode As Integer)
            If errorCode <> 0 Then
                Throw New OPCException(errorCode)
            End If
        End Sub

        Public Shared Function IsOPCError(ByVal errorCode As Integer) As Boolean
            Return (errorCode <> 0)
        End Function

        ''' <summary>
        ''' Splits the quality word with three masks: &amp;HC0 picks the master quality, &amp;HFC
        ''' the status (which includes the master bits), and &amp;H3 the limit. Each part is looked
        ''' up as a resource keyed by its enum name. Status and limit are appended only when their
        ''' value is defined in their enum. For example, q = &amp;HC0 gives master and status 192
        ''' and limit 0: the status text is appended only if OPC_QUALITY_STATUS defines 192, and the
        ''' limit is skipped.
        ''' </summary>
        Public Shared Function QualityToString(ByVal q As Short) As String
            ' MASTER
            Dim master_result As OPC.DA.OPC_QUALITY_MASTER = CType((q And &HC0), Short)
            Dim s As String = Risorse.TestiDLL.ResourceManager.GetString(master_result.ToString())

            ' STATUS
            Dim check_status As Short = (q And &HFC)

            If [Enum].IsDefined(GetType(OPC.DA.OPC_QUALITY_STATUS), check_status) Then
                s = s & " - " & Risorse.TestiDLL.ResourceManager().GetString(CType(check_status, OPC.DA.OPC_QUALITY_STATUS).ToString())
            End If

            ' LIMIT
            Dim check_limit As Short = (q And &H3)
            If [Enum].IsDefined(GetType(OPC.DA.OPC_QUALITY_LIMIT), check_limit) Then
                Dim status As OPC.DA.OPC_QUALITY_LIMIT = CType(check_limit, OPC.DA.OPC_QUALITY_LIMIT)
                ' evita stampa di "NOT LIMITED"
                If 0 <> CType(status, Short) Then
                    s = s & " - " & Risorse.TestiDLL.ResourceManager().GetString(CType(check_limit, OPC.DA.OPC_QUALITY_LIMIT).ToString())
                End If
            End If

            Return s
        End Function

        ''' <summary>
        ''' Formats a property value by its OPC property ID. IDs 1 to 5 need val of the matching
        ''' type, because their casts throw otherwise; any other ID uses ToString.
        ''' </summary>
        Public Shared Function PropertyValueToString(ByVal propID As Integer, ByVal val As Object) As String
            Select Case propID
                Case 1 ' OPC_PROPERTY_DATATYPE 
                    Return UtilityOPC.VarEnumToString(CType(val, Short))
                Case 2 ' OPC_PROPERTY_VALUE 
                    Return ValueToString(val)
                Case 3 ' OPC_PROPERTY_QUALITY 
                    Return QualityToString(CType(val, Short))
                Case 4 ' OPC_PROPERTY_TIMESTAMP
                    Dim t As DateTime = CType(val, DateTime)
                    ' Appends milliseconds as three digits after the culture's long time text; for
                    ' example, 7 ms gives ":007".
                    Return t.ToLongTimeString() & String.Format(":{0:000}", t.Millisecond)
                Case 5 ' OPC_PROPERTY_ACCESS_RIGHTS
                    Return AccessRightsToString(CType(CInt(val), OPC.DA.OPC_ACCESS_RIGHTS))
                Case Else
                    Return val.ToString
            End Select
        End Function

        ''' <summary>
        ''' The resource key is "OPC_ACCESS_RIGHTS_" plus the member name that ToString produces.
        ''' </summary>
        Public Shared Function AccessRightsToString(ByVal ar As OPC.DA.OPC_ACCESS_RIGHTS) As String
            Return Risorse.TestiDLL.ResourceManager.GetString("OPC_ACCESS_RIGHTS_" & ar.ToString)
        End Function

        ''' <summary>
        ''' Arrays print as their elements joined by semicolons inside square brackets; for example,
        ''' {1, 2, 3} gives "[1;2;3]". An empty array gives "[]" and Nothing gives an empty string.
        ''' </summary>
        Public Shared Function ValueToString(ByVal value As Object) As String
            If value IsNot Nothing Then
                If IsArray(value) Then
                    Dim s As String = "["
                    Dim a As Array = CType(value, Array)
                    If a.Length = 0 Then
                        Return "[]"
                    Else
                        Dim i As Integer
                        For i = LBound(a) To UBound(a)
                            s = s & a.GetValue(i).ToString & ";"
                        Next
                        ' Removes the trailing separator left by the loop; the empty case has
                        ' already returned, so at least one ';' is present.
                        s = s.Substring(0, s.Length - 1) & "]"
                        Return s
                    End If
                Else
                    Return value.ToString
                End If
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Byte size of one native VARIANT: 24 with 8-byte pointers and 16 with 4-byte pointers.
        ''' GetVARIANTs uses it as the stride between elements.
        ''' </summary>
        Public Shared ReadOnly Property VariantConstSize() As Integer
            Get
                If IntPtr.Size = 8 Then
                    Return 24
                Else
                    Return 16
                End If
            End Get
        End Property

        ''' <summary>
        ''' Copies size Int32 values from native memory; a null pointer or a non-positive size
        ''' yields Nothing. With deallocate, the block is freed with FreeCoTaskMem, so it must come
        ''' from the COM task allocator, and the caller's pointer is set to zero.
        ''' </summary>
        Friend Shared Function GetInt32s(ByRef pArray As IntPtr, ByVal size As Integer, ByVal deallocate As Boolean) As Int32()
            If (pArray = IntPtr.Zero) OrElse (Not (size > 0)) Then
                Return Nothing
            End If
            Dim datas(size - 1) As Int32
            Marshal.Copy(pArray, datas, 0, size)
            If deallocate Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pArray)
                pArray = IntPtr.Zero
            End If
            Return datas
        End Function

        ''' <summary>
        ''' Reads a table of pointers to null-terminated UTF-16 strings. The table is copied first,
        ''' then each string is read and, with deallocate, freed, and only then is the table itself
        ''' freed.
        ''' </summary>
        Friend Shared Function GetUnicodeStrings(ByRef pArray As IntPtr, ByVal size As Integer, ByVal deallocate As Boolean) As String()
            If (pArray = IntPtr.Zero) OrElse (Not (size > 0)) Then
                Return Nothing
            End If
            Dim stringPtrs(size - 1) As IntPtr
            ' The pointer width decides whether the table entries are read as 8-byte or 4-byte
            ' integers.
            If IntPtr.Size = 8 Then
                Dim datas(size - 1) As Int64
                Marshal.Copy(pArray, datas, 0, size)
                Dim i As Integer
                For i = 0 To size - 1
                    stringPtrs(i) = CType(datas(i), IntPtr)
                Next i
            Else
                Dim datas(size - 1) As Integer
                Marshal.Copy(pArray, datas, 0, size)
                Dim i As Integer
                For i = 0 To size - 1
                    stringPtrs(i) = CType(datas(i), IntPtr)
                Next i
            End If
            Dim strings(size - 1) As String
            Dim j As Integer
            For j = 0 To size - 1
                strings(j) = Marshal.PtrToStringUni(stringPtrs(j))
                If deallocate Then
                    System.Runtime.InteropServices.Marshal.FreeCoTaskMem(stringPtrs(j))
                End If
            Next
            If deallocate Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pArray)
                pArray = IntPtr.Zero
            End If
            Return strings
        End Function

        ''' <summary>
        ''' Same contract as GetInt32s, for 16-bit values.
        ''' </summary>
        Friend Shared Function GetInt16s(ByRef pArray As IntPtr, ByVal size As Integer, ByVal deallocate As Boolean) As Int16()
            If (pArray = IntPtr.Zero) OrElse (Not (size > 0)) Then
                Return Nothing
            End If
            Dim datas(size - 1) As Int16
            Marshal.Copy(pArray, datas, 0, size)
            If deallocate Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pArray)
                pArray = IntPtr.Zero
            End If
            Return datas
        End Function

        ''' <summary>
        ''' Converts size consecutive native VARIANTs into objects. An element that fails to convert
        ''' becomes Nothing, and the pointer still advances by VariantConstSize, so one bad entry
        ''' does not shift the rest. With deallocate, the block is freed and the caller's pointer is
        ''' zeroed after the loop.
        ''' </summary>
        Public Shared Function GetVARIANTs(ByRef pArray As IntPtr, ByVal size As Integer, ByVal deallocate As Boolean) As Object()
            If (pArray = IntPtr.Zero) OrElse (Not (size > 0)) Then
                Return Nothing
            End If
            Dim datas(size - 1) As Object
            Dim p As IntPtr = pArray
            Dim i As Integer
            For i = 0 To size - 1
                Try
                    datas(i) = Marshal.GetObjectForNativeVariant(p)
                    If deallocate Then
                        ' Cleared only after the managed value has been taken from it, releasing
                        ' whatever that VARIANT itself owns.
                        VariantClear(p)
                    End If
                Catch e As Exception
                    datas(i) = Nothing
                End Try
                If IntPtr.Size = 8 Then
                    p = CType(p.ToInt64 + VariantConstSize, IntPtr)
                Else
                    p = CType(p.ToInt32 + VariantConstSize, IntPtr)
                End If

            Next
            If deallocate Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pArray)
                pArray = IntPtr.Zero
            End If
            Return datas
        End Function

        ''' <summary>
        ''' Releases only COM objects; managed objects and Nothing are ignored. ReleaseComObject
        ''' drops a reference held by the runtime wrapper.
        ''' </summary>
        Public Shared Sub ReleaseServer(ByVal server As Object)
            If server IsNot Nothing Then
                If server.GetType.IsCOMObject Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(server)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string for unset times and otherwise formats with DateTimeFormat. The
        ''' order matters: ToFileTime throws for MinValue, and OrElse makes the MinValue test run
        ''' first.
        ''' </summary>
        Public Shared Function TimeToString(ByVal t As DateTime) As String
            If (t = DateTime.MinValue) OrElse (t.ToFileTime = 0) Then
                Return String.Empty
            Else
                Return t.ToString(mDateTimeFormat)
            End If
        End Function

        ''' <summary>
        ''' Shared by all callers, so setting DateTimeFormat changes every later TimeToString
        ''' result; the default is day/month/year with milliseconds.
        ''' </summary>
        Private Shared mDateTimeFormat As String = "dd/MM/yyyy HH:mm:ss.fff"
        Public Shared Property DateTimeFormat() As String
            Get
                Return mDateTimeFormat
            End Get
            Set(ByVal value As String)
                mDateTimeFormat = value
            End Set
        End Property
    End Class

End Namespace
