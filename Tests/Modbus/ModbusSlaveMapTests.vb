Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports Landador.Mapping
Imports Landador.Modbus

''' <summary>
''' The gateway's join of a Modbus variable to an OPC side (Mapping with a ModbusSlaveMap), with a
''' Modbus master on this machine.
''' </summary>
Public Class ModbusSlaveMapTests
    Implements IDisposable

    ''' <summary>An OPC side that records what it is given.</summary>
    Private Class OpcSide
        Inherits Map
        ''' <summary>
        ''' Holds each value handed to Write, in order, so tests can see what the Modbus side
        ''' pushed.
        ''' </summary>
        Public ReadOnly Written As New List(Of Object)
        ''' <summary>
        ''' The four fixed parameters are what serialization must keep for Map1.
        ''' </summary>
        Public Overrides ReadOnly Property Parameters As List(Of String) = New List(Of String) From {"Srv", "G1", "Tag", "Value"}
        Public Overrides ReadOnly Property ParametersToString As String = ""
        Public Overrides ReadOnly Property IsWritable As Boolean = True
        Public Overrides Sub Write(o As Object)
            Written.Add(o)
        End Sub
        Public Overrides Function GetValue() As Object
            Return Nothing
        End Function
        Public Overrides Function GetQuality() As Landador.Driver.Quality
            Return Landador.Driver.Quality.Good
        End Function
    End Class

    ''' <summary>
    ''' V1 is at AddressBase1 3, which is protocol address 2, the address the requests below use.
    ''' </summary>
    Private ReadOnly mSlave As New ModbusSlave With {.Name = "S1", .Port = Gateway.DriverTests.FreePort()}
    Private ReadOnly mVar As New Variable With {.Name = "V1", .AddressBase1 = 3, .DataType = ModbusSlaveDataType._INT}
    Private ReadOnly mOpc As New OpcSide
    Private ReadOnly mMapping As Mapping.Mapping

    Public Sub New()
        Dim area As New MemoryArea With {.Type = DataModel.HoldingRegister, .Length = 10}
        mSlave.MemoryAreas.Add(area)
        area.Variables.Add(mVar)
        ' The OPC side is Map1 and the slave variable Map2. The mapping exists before Connect, so
        ' it is in place for the first request.
        mMapping = New Mapping.Mapping(mOpc, New ModbusSlaveMap(mVar))
        mSlave.Connect()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance per test and disposes it afterwards, so each test gets a
        ' fresh slave on a new port.
        mSlave.Disconnect()
    End Sub

    ''' <summary>Sends one request PDU for unit 1 and returns the response PDU.</summary>
    Private Function request(ParamArray pdu As Byte()) As Byte()
        Using c As New TcpClient()
            c.Connect(IPAddress.Loopback, mSlave.Port)
            Dim s = c.GetStream()
            ' MBAP header: transaction 1, protocol 0, then a length byte counting the unit id plus
            ' the PDU, then unit 1.
            Dim frame = New Byte() {0, 1, 0, 0, 0, CByte(pdu.Length + 1), 1}.Concat(pdu).ToArray()
            s.Write(frame, 0, frame.Length)
            Dim r(259) As Byte, n = 0
            ' Reads until the 7-byte header is in and then the whole frame, whose size is 6 +
            ' r(5). Only the low length byte is used, which is enough for these short replies.
            Do While n < 7 OrElse n < 6 + r(5)
                Dim k = s.Read(r, n, r.Length - n)
                If k = 0 Then Throw New EndOfStreamException()
                n += k
            Loop
            ' The PDU is the r(5) - 1 bytes after the header, since the length includes the unit
            ' id.
            Return r.Skip(7).Take(r(5) - 1).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ClientWriteGoesToTheOpcSideUntilDisposed()
        ' Function 6 writes 0xFFFE to address 2. As an INT it reaches the OPC side as the Short
        ' -2.
        request(6, 0, 2, &HFF, &HFE)
        Assert.Equal(New Object() {-2S}, mOpc.Written)

        ' After the mapping is disposed, the write of 7 no longer reaches the OPC side, so the
        ' count stays 1.
        mMapping.Dispose()
        request(6, 0, 2, 0, 7)
        Assert.Equal(1, mOpc.Written.Count)
    End Sub

    <Fact>
    Public Sub OpcValueReachesTheRegister()
        mOpc.MappedVar.Write(1234)
        ' 1234 is 0x04D2. The reply is function 3, byte count 2, then the register big-endian.
        ' Written stays empty, so the value coming from OPC is not echoed back to it.
        Assert.Equal(New Byte() {3, 2, &H4, &HD2}, request(3, 0, 2, 0, 1))
        Assert.Empty(mOpc.Written)
    End Sub

    <Fact>
    Public Sub ParametersAreSavedAndTheMapsAreNot()
        Dim ser As New XmlSerializer(GetType(Mapping.Mapping))
        Dim sw As New StringWriter()
        ser.Serialize(sw, mMapping)
        Dim m = CType(ser.Deserialize(New StringReader(sw.ToString)), Mapping.Mapping)
        ' The maps are not serialized; only their parameters come back, and for the slave side
        ' these are slave, area type and variable name.
        Assert.Null(m.Map2)
        Assert.Equal({"Srv", "G1", "Tag", "Value"}, m.ParametersMap1)
        Assert.Equal({"S1", "HoldingRegister", "V1"}, m.ParametersMap2)
    End Sub
End Class
