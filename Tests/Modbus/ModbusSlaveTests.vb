Imports System.Net
Imports System.Net.Sockets
Imports Landador.Modbus

''' <summary>
''' A Modbus slave with a holding register area of 100 registers, answering a real TCP master on
''' this machine.
''' </summary>
Public Class ModbusSlaveTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own slave on a free port, with a 100-register holding area.
    ''' </summary>
    Private ReadOnly mSlave As New ModbusSlave With {.Name = "Test", .Port = Gateway.DriverTests.FreePort()}
    Private ReadOnly mArea As New MemoryArea With {.Type = DataModel.HoldingRegister, .Length = 100}

    Public Sub New()
        mSlave.MemoryAreas.Add(mArea)
        mSlave.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mSlave.Disconnect()
    End Sub

    Private Function addVariable(address As Integer, type As ModbusSlaveDataType, Optional length As Integer = 0, Optional bit As Integer = -1) As Variable
        ' The name is the current variable count, so each added variable gets a distinct name.
        ' Length 0 and Bit -1 are the defaults for types that need neither.
        Dim v As New Variable With {.Name = mArea.Variables.Count.ToString, .AddressBase1 = CUShort(address), .DataType = type, .Length = length, .Bit = bit}
        mArea.Variables.Add(v)
        Return v
    End Function

    ''' <summary>Sends one request PDU for unit 1 and returns the response PDU.</summary>
    Private Function request(ParamArray pdu As Byte()) As Byte()
        Using c As New TcpClient()
            c.Connect(IPAddress.Loopback, mSlave.Port)
            Dim s = c.GetStream()
            ' A 5 s read timeout makes a silent slave fail the test instead of hanging it.
            s.ReadTimeout = 5000
            Dim frame = New Byte() {0, 1, 0, 0, 0, CByte(pdu.Length + 1), 1}.Concat(pdu).ToArray()
            s.Write(frame, 0, frame.Length)
            Dim header = readBytes(s, 7)
            ' The header's length byte counts the unit id, so the PDU is header(5) - 1 bytes.
            Return readBytes(s, header(5) - 1)
        End Using
    End Function

    Private Shared Function readBytes(s As NetworkStream, count As Integer) As Byte()
        Dim b(count - 1) As Byte, n = 0
        Do While n < count
            Dim r = s.Read(b, n, count - n)
            ' Read may return fewer bytes than asked for, so the loop continues; a 0 means the
            ' connection closed before the count was reached.
            If r = 0 Then Throw New IO.EndOfStreamException()
            n += r
        Loop
        Return b
    End Function

    Private Function readHolding(first As Integer, count As Integer) As Integer()
        ' Function 3 with 0-based start and count, each sent as one low byte, so both stay below
        ' 256. Register i is big-endian at bytes 2+2i and 3+2i, after the function code and byte
        ' count.
        Dim r = request(3, 0, CByte(first), 0, CByte(count))
        Return Enumerable.Range(0, count).Select(Function(i) CInt(r(2 + 2 * i)) << 8 Or r(3 + 2 * i)).ToArray()
    End Function

    ''' <summary>
    ''' Each variable sits at AddressBase1 5 and is read from protocol address 4, high word first.
    ''' For example, 70000 = 0x00011170 gives {1, 0x1170}, and "ABC" with length 3 fills two
    ''' registers, the last byte 0.
    ''' </summary>
    <Theory>
    <InlineData(ModbusSlaveDataType._INT, 0, -2S, New Integer() {&HFFFE})>
    <InlineData(ModbusSlaveDataType._DINT, 0, 70000, New Integer() {&H1, &H1170})>
    <InlineData(ModbusSlaveDataType._REAL, 0, 1.5F, New Integer() {&H3FC0, 0})>
    <InlineData(ModbusSlaveDataType._LINT, 0, -2L, New Integer() {&HFFFF, &HFFFF, &HFFFF, &HFFFE})>
    <InlineData(ModbusSlaveDataType._QWORD, 0, 1.0, New Integer() {&H3FF0, 0, 0, 0})>
    <InlineData(ModbusSlaveDataType._STRING, 3, "ABC", New Integer() {&H4142, &H4300})>
    <InlineData(ModbusSlaveDataType._ARRAY_OF_INT, 2, New Short() {1, -1}, New Integer() {1, &HFFFF})>
    Public Sub ValueIsReadAsItsEncoding(type As ModbusSlaveDataType, length As Integer, value As Object, expected As Integer())
        addVariable(5, type, length).Value = value
        Assert.Equal(expected, readHolding(4, expected.Length))
    End Sub

    <Fact>
    Public Sub BitsArePackedInOneRegister()
        ' Both bits share register 10 (protocol address 9): bit 0 and bit 3 set give 1 + 8 = 9.
        Dim b0 = addVariable(10, ModbusSlaveDataType.Bit, bit:=0)
        Dim b3 = addVariable(10, ModbusSlaveDataType.Bit, bit:=3)
        b0.Value = True
        b3.Value = True
        Assert.Equal({9}, readHolding(9, 1))

        Dim raised As New List(Of Variable)
        AddHandler b0.Updated, Sub(s, e) raised.Add(CType(s, Variable))
        AddHandler b3.Updated, Sub(s, e) raised.Add(CType(s, Variable))
        ' Writing 8 clears bit 0 and keeps bit 3. Only b0 changed, so only b0 raises Updated.
        request(6, 0, 9, 0, 8)
        Assert.Equal(False, b0.Value)
        Assert.Equal(True, b3.Value)
        Assert.Equal({b0}, raised)
    End Sub

    <Fact>
    Public Sub WriteMultipleRegistersReachesTheVariable()
        Dim v = addVariable(20, ModbusSlaveDataType._DINT)
        Dim raised = 0
        AddHandler v.Updated, Sub(s, e) raised += 1
        ' Function 16 at start 19, count 2, byte count 4, data 0x0001 and 0x1170, which is 70000.
        ' The reply echoes function, start and count, and Updated fires once for the whole write.
        Dim answer = request(16, 0, 19, 0, 2, 4, 0, 1, &H11, &H70)
        Assert.Equal(New Byte() {16, 0, 19, 0, 2}, answer)
        Assert.Equal(70000, v.Value)
        Assert.Equal(1, raised)
    End Sub

    <Theory>
    <InlineData(New Byte() {3, 0, 99, 0, 2}, 2)>
    <InlineData(New Byte() {3, 0, 0, 0, 0}, 3)>
    <InlineData(New Byte() {43, 14, 1, 0}, 1)>
    Public Sub BadRequestGetsExceptionCode(pdu As Byte(), code As Integer)
        ' Replies carry the function code with 0x80 set plus a standard exception code. Reading 2
        ' registers from 99 runs past the 100-register area, giving 2. A count of 0 gives 3.
        ' Function 43 is not served, giving 1.
        Assert.Equal(New Byte() {CByte(pdu(0) Or &H80), CByte(code)}, request(pdu))
    End Sub
End Class
