Imports System.Xml.Serialization

Namespace Modbus
''' <summary>
''' Variabile Modbus: a value laid out on the registers or bits of its memory area by its data type.
''' In a register area a BOOL or an ARRAY OF BOOL is bit-addressed from bit Bit (0 = least
''' significant) of register AddressBase1; in a coil or discrete input area every variable is
''' bit-addressed from AddressBase1. Values of several registers go high word first, strings two
''' Latin-1 characters per register, high byte first.
''' </summary>
Public Class Variable

    Private mValue As Object
    Private Shared ReadOnly mLatin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>
    ''' Raised when a Modbus master changes the value (FC 5, 6, 15, 16), on the connection's thread.
    ''' Setting Value does not raise it.
    ''' </summary>
    Public Event Updated(ByVal sender As Object, ByVal e As EventArgs)

    Public Property Name As String
    ''' <summary>Indirizzo Modbus, 1-based (the first register of the area is 1).</summary>
    Public Property AddressBase1 As UShort = 1
    Public Property DataType As ModbusSlaveDataType
    ''' <summary>Elements of an array or characters of a string; not used by the other types.</summary>
    Public Property Length As Integer
    ''' <summary>Bit in the register (0-15) of a packed BOOL; -1 where there is none.</summary>
    Public Property Bit As Integer = -1

    <XmlIgnore>
    Public Property MemoryArea As MemoryArea

    ''' <summary>
    ''' The value as the Modbus master sees it: setting it converts it to the data type (a Date
    ''' into a 64-bit integer becomes its FILETIME) and writes it into the area.
    ''' </summary>
    <XmlIgnore>
    Public Property Value As Object
        Get
            Return mValue
        End Get
        Set(value As Object)
            Dim area = MemoryArea
            Try
                If area Is Nothing Then
                    mValue = store(value, Nothing)
                Else
                    SyncLock area.SyncRoot
                        mValue = store(value, area)
                    End SyncLock
                End If
            Catch ex As Exception
                area?.ModbusSlave?.WriteLog(String.Format("{0}: {1} -> {2}: {3}", Name, FormatValue(value), DataTypeName, ex.Message), McLog.TipoLog.Errore)
                Return
            End Try
            area?.ModbusSlave?.OnValuesChanged()
        End Set
    End Property

    ''' <summary>
    ''' Registers (register area) or bits (coil and input areas) the variable covers.
    ''' </summary>
    Public ReadOnly Property NumElements As Integer
        Get
            If IsBitAddressed AndAlso IsInRegisterArea Then
                Return (FirstIndex + BitCount - 1) \ 16 - FirstIndex \ 16 + 1
            ElseIf IsBitAddressed Then
                Return BitCount
            Else
                Return WordCount
            End If
        End Get
    End Property

#Region "Display"
    ''' <summary>Address as shown to the user, e.g. 4x00012 or 4x00012:03 for a packed bit.</summary>
    Public ReadOnly Property Address As String
        Get
            Dim prefix = If(MemoryArea Is Nothing, "", CInt(MemoryArea.Type).ToString & "x")
            Dim s = prefix & AddressBase1.ToString("00000")
            If IsInRegisterArea AndAlso DataType = ModbusSlaveDataType.Bit AndAlso Bit >= 0 Then s &= ":" & Bit.ToString("00")
            Return s
        End Get
    End Property

    Public ReadOnly Property DataTypeName As String
        Get
            Dim et = ElementType
            Dim n = If(et = ModbusSlaveDataType._BOOL, "BOOL", et.ToString.TrimStart("_"c))
            Return If(IsArray, "ARRAY OF " & n, n)
        End Get
    End Property

    ''' <summary>The value as text; an array {1, 2} gives "[1;2]" like the OPC items.</summary>
    Public ReadOnly Property ValueToString As String
        Get
            Return FormatValue(mValue)
        End Get
    End Property

    Friend Shared Function FormatValue(value As Object) As String
        If value Is Nothing Then Return String.Empty
        If TypeOf value Is Array Then
            Return "[" & String.Join(";", CType(value, Array).Cast(Of Object).Select(Function(o) o.ToString)) & "]"
        End If
        Return value.ToString
    End Function
#End Region

#Region "Layout"
    Private ReadOnly Property IsArray As Boolean
        Get
            Return DataType > 100
        End Get
    End Property

    Private ReadOnly Property ElementType As ModbusSlaveDataType
        Get
            Return If(IsArray, CType(DataType - 100, ModbusSlaveDataType), DataType)
        End Get
    End Property

    Private ReadOnly Property ElementCount As Integer
        Get
            Return If(IsArray, Math.Max(1, Length), 1)
        End Get
    End Property

    Private ReadOnly Property IsInRegisterArea As Boolean
        Get
            Return MemoryArea Is Nothing OrElse MemoryArea.IsRegisterArea
        End Get
    End Property

    Friend ReadOnly Property IsBitAddressed As Boolean
        Get
            Return ElementType = ModbusSlaveDataType._BOOL OrElse Not IsInRegisterArea
        End Get
    End Property

    ''' <summary>First bit (bit-addressed) or register of the variable in its area, 0-based.</summary>
    Friend ReadOnly Property FirstIndex As Integer
        Get
            If IsBitAddressed AndAlso IsInRegisterArea Then Return (AddressBase1 - 1) * 16 + Math.Max(0, Bit)
            Return AddressBase1 - 1
        End Get
    End Property

    Private ReadOnly Property BitCount As Integer
        Get
            Return ElementCount
        End Get
    End Property

    Private ReadOnly Property WordCount As Integer
        Get
            If ElementType = ModbusSlaveDataType._STRING Then Return (Math.Max(1, Length) + 1) \ 2
            Return ElementCount * elementWords(ElementType)
        End Get
    End Property

    Private Shared Function elementWords(t As ModbusSlaveDataType) As Integer
        Select Case t
            Case ModbusSlaveDataType._DINT, ModbusSlaveDataType._DWORD, ModbusSlaveDataType._REAL
                Return 2
            Case ModbusSlaveDataType._LINT, ModbusSlaveDataType._ULINT, ModbusSlaveDataType._QWORD
                Return 4
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' True if the variable lies on the registers (register area) or bits (other areas) first to
    ''' first + count - 1.
    ''' </summary>
    Friend Function Overlaps(first As Integer, count As Integer) As Boolean
        Dim start = If(IsBitAddressed AndAlso IsInRegisterArea, FirstIndex \ 16, FirstIndex)
        Return start < first + count AndAlso first < start + NumElements
    End Function
#End Region

#Region "Encoding"
    ''' <summary>
    ''' Encodes value, writes it into area if given, and returns the value decoded back.
    ''' </summary>
    Private Function store(value As Object, area As MemoryArea) As Object
        If IsBitAddressed Then
            Dim bits = toBits(value)
            area?.SetBits(FirstIndex, bits)
            Return fromBits(bits)
        Else
            Dim words = toWords(value)
            area?.SetRegisters(FirstIndex, words)
            Return fromWords(words)
        End If
    End Function

    ''' <summary>
    ''' Reads the value back from the area after a master's write (the caller holds the area's
    ''' lock). Returns True if it changed.
    ''' </summary>
    Friend Function Refresh() As Boolean
        Dim v = If(IsBitAddressed, fromBits(MemoryArea.GetBits(FirstIndex, BitCount)), fromWords(MemoryArea.GetRegisters(FirstIndex, WordCount)))
        If mValue IsNot Nothing AndAlso FormatValue(v) = FormatValue(mValue) Then Return False
        mValue = v
        Return True
    End Function

    Friend Sub RaiseUpdated()
        RaiseEvent Updated(Me, EventArgs.Empty)
    End Sub

    Private Function elements(value As Object) As Array
        If value Is Nothing Then Return New Object() {}
        If TypeOf value Is Array Then Return CType(value, Array)
        Return New Object() {value}
    End Function

    Private Function toBits(value As Object) As Boolean()
        Dim items = elements(value)
        Dim bits(BitCount - 1) As Boolean
        For i = 0 To Math.Min(bits.Length, items.Length) - 1
            bits(i) = CBool(items.GetValue(i))
        Next
        Return bits
    End Function

    Private Function fromBits(bits As Boolean()) As Object
        If IsArray Then Return bits.Clone()
        Return bits(0)
    End Function

    Private Function toWords(value As Object) As UShort()
        Dim words(WordCount - 1) As UShort
        If ElementType = ModbusSlaveDataType._STRING Then
            Dim s = If(value Is Nothing, String.Empty, value.ToString)
            If s.Length > words.Length * 2 Then s = s.Substring(0, words.Length * 2)
            Dim b(words.Length * 2 - 1) As Byte
            mLatin1.GetBytes(s, 0, s.Length, b, 0)
            For i = 0 To words.Length - 1
                words(i) = CUShort(CInt(b(2 * i)) << 8 Or b(2 * i + 1))
            Next
        Else
            Dim items = elements(value)
            Dim size = elementWords(ElementType)
            For i = 0 To Math.Min(ElementCount, items.Length) - 1
                Dim b = elementBytes(items.GetValue(i))
                For j = 0 To size - 1
                    words(i * size + j) = CUShort(CInt(b(2 * j)) << 8 Or b(2 * j + 1))
                Next
            Next
        End If
        Return words
    End Function

    Private Function fromWords(words As UShort()) As Object
        If ElementType = ModbusSlaveDataType._STRING Then
            Dim b(words.Length * 2 - 1) As Byte
            For i = 0 To words.Length - 1
                b(2 * i) = CByte(words(i) >> 8)
                b(2 * i + 1) = CByte(words(i) And &HFF)
            Next
            Dim s = mLatin1.GetString(b, 0, Math.Min(b.Length, Math.Max(1, Length)))
            Dim nul = s.IndexOf(ChrW(0))
            Return If(nul >= 0, s.Substring(0, nul), s)
        End If
        Dim size = elementWords(ElementType)
        If Not IsArray Then Return elementFromWords(words, 0)
        Dim first = elementFromWords(words, 0)
        Dim arr = Array.CreateInstance(first.GetType, ElementCount)
        For i = 0 To ElementCount - 1
            arr.SetValue(elementFromWords(words, i * size), i)
        Next
        Return arr
    End Function

    ''' <summary>The element's bytes, most significant first.</summary>
    Private Function elementBytes(v As Object) As Byte()
        Dim b As Byte()
        Select Case ElementType
            Case ModbusSlaveDataType._INT : b = BitConverter.GetBytes(CShort(v))
            Case ModbusSlaveDataType._DINT : b = BitConverter.GetBytes(CInt(v))
            Case ModbusSlaveDataType._DWORD : b = BitConverter.GetBytes(CUInt(v))
            Case ModbusSlaveDataType._REAL : b = BitConverter.GetBytes(CSng(v))
            Case ModbusSlaveDataType._LINT
                b = BitConverter.GetBytes(If(TypeOf v Is Date, CDate(v).ToFileTime(), CLng(v)))
            Case ModbusSlaveDataType._ULINT : b = BitConverter.GetBytes(CULng(v))
            Case ModbusSlaveDataType._QWORD : b = BitConverter.GetBytes(CDbl(v))
            Case Else : b = BitConverter.GetBytes(CUShort(v))
        End Select
        If BitConverter.IsLittleEndian Then Array.Reverse(b)
        Return b
    End Function

    Private Function elementFromWords(words As UShort(), start As Integer) As Object
        Dim size = elementWords(ElementType)
        Dim b(size * 2 - 1) As Byte
        For j = 0 To size - 1
            b(2 * j) = CByte(words(start + j) >> 8)
            b(2 * j + 1) = CByte(words(start + j) And &HFF)
        Next
        If BitConverter.IsLittleEndian Then Array.Reverse(b)
        Select Case ElementType
            Case ModbusSlaveDataType._INT : Return BitConverter.ToInt16(b, 0)
            Case ModbusSlaveDataType._DINT : Return BitConverter.ToInt32(b, 0)
            Case ModbusSlaveDataType._DWORD : Return BitConverter.ToUInt32(b, 0)
            Case ModbusSlaveDataType._REAL : Return BitConverter.ToSingle(b, 0)
            Case ModbusSlaveDataType._LINT : Return BitConverter.ToInt64(b, 0)
            Case ModbusSlaveDataType._ULINT : Return BitConverter.ToUInt64(b, 0)
            Case ModbusSlaveDataType._QWORD : Return BitConverter.ToDouble(b, 0)
            Case Else : Return BitConverter.ToUInt16(b, 0)
        End Select
    End Function
#End Region

End Class
End Namespace
