Imports System.Collections.ObjectModel
Imports System.Net
Imports System.Net.Sockets

Namespace Modbus
''' <summary>
''' Slave Modbus. Once connected it is a Modbus TCP server on Address:Port answering requests for
''' UnitId (requests for other units get no answer): FC 1-4 read, FC 5, 6, 15 and 16 write, with
''' the exception codes 01 (function), 02 (address) and 03 (value).
''' </summary>
Public Class ModbusSlave

    ''' <summary>
    ''' Exception codes go in the second byte of an exception answer; code 4 is sent only when
    ''' handling a request throws.
    ''' </summary>
    Private Const ILLEGAL_FUNCTION As Byte = 1
    Private Const ILLEGAL_DATA_ADDRESS As Byte = 2
    Private Const ILLEGAL_DATA_VALUE As Byte = 3
    Private Const SERVER_DEVICE_FAILURE As Byte = 4

    ''' <summary>
    ''' findArea searches these areas in insertion order, so when two areas of one type both hold a
    ''' range, the one added first answers.
    ''' </summary>
    Private ReadOnly mMemoryAreas As MemoryAreaCollection
    ''' <summary>
    ''' Nothing while disconnected; the accept loop compares it with its own listener to learn that
    ''' Disconnect has run.
    ''' </summary>
    Private mListener As TcpListener
    ''' <summary>
    ''' Masters being served, under their own lock because the accept loop, each connection's
    ''' Finally and Disconnect all change the list from different threads.
    ''' </summary>
    Private ReadOnly mClients As New List(Of TcpClient)

    ''' <summary>
    ''' Raised on whatever thread calls WriteLog, often a connection's thread-pool thread.
    ''' </summary>
    Public Event Log(ByVal sender As Object, ByVal e As Global.Landador.Log.LogEventArgs)
    ''' <summary>Raised when values of the slave's variables change, from either side.</summary>
    Public Event ValuesChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        ' The collection sets each added area's ModbusSlave to this slave, through which areas and
        ' variables log and raise ValuesChanged.
        mMemoryAreas = New MemoryAreaCollection(Me)
    End Sub

    Public Property Name As String
    ''' <summary>Host name or IP address to listen on; empty listens on every interface.</summary>
    Public Property Address As String = "localhost"
    Public Property Port As Integer = 502
    ''' <summary>
    ''' Compared with the unit byte of each MBAP header.
    ''' </summary>
    Public Property UnitId As Byte = 1

    Public ReadOnly Property MemoryAreas As MemoryAreaCollection
        Get
            Return mMemoryAreas
        End Get
    End Property

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return mListener IsNot Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

#Region "Server"
    ''' <summary>Starts listening; a failure is logged and leaves the slave disconnected.</summary>
    Public Sub Connect()
        ' A second Connect does not open a second listener.
        If IsConnected Then Return
        Try
            ' getIPAddress throws for an unresolvable host; the Catch logs it and mListener stays
            ' Nothing.
            Dim l As New TcpListener(getIPAddress(), Port)
            l.Start()
            ' Set only after Start succeeds, so a failed Start leaves IsConnected False.
            mListener = l
            WriteLog(String.Format("Modbus slave {0}: listening on {1}", Name, l.LocalEndpoint), McLog.TipoLog.Info)
            ' Not awaited: it runs until its first pending accept and then returns, so Connect
            ' does not block.
            acceptClients(l)
        Catch ex As Exception
            WriteLog(String.Format("Modbus slave {0}: {1}:{2}: {3}", Name, Address, Port, ex.Message), McLog.TipoLog.Errore)
        End Try
    End Sub

    ''' <summary>Stops listening and closes the masters' connections.</summary>
    Public Sub Disconnect()
        Dim l = mListener
        If l Is Nothing Then Return
        ' Cleared before Stop, so an accept completing meanwhile finds mListener changed and
        ' closes that master.
        mListener = Nothing
        ' Stop makes the pending AcceptTcpClientAsync throw, which ends the accept loop.
        l.Stop()
        Dim clients As TcpClient()
        ' Snapshot and clear under the lock, close outside it; each closed connection's read then
        ' fails and its Finally finds nothing to remove.
        SyncLock mClients
            clients = mClients.ToArray()
            mClients.Clear()
        End SyncLock
        For Each c In clients
            c.Close()
        Next
        WriteLog(String.Format("Modbus slave {0}: stopped", Name), McLog.TipoLog.Info)
    End Sub

    Private Function getIPAddress() As IPAddress
        Dim ip As IPAddress = Nothing
        ' IPAddress.Any is the IPv4 wildcard.
        If String.IsNullOrWhiteSpace(Address) Then Return IPAddress.Any
        If IPAddress.TryParse(Address, ip) Then Return ip
        Dim all = Dns.GetHostAddresses(Address)
        Return If(all.FirstOrDefault(Function(a) a.AddressFamily = AddressFamily.InterNetwork), all(0))
    End Function

    Private Async Sub acceptClients(l As TcpListener)
        Do
            Dim c As TcpClient
            Try
                c = Await l.AcceptTcpClientAsync().ConfigureAwait(False)
            Catch ex As Exception
                ' Stop closes the listener and ends the loop.
                Return
            End Try
            SyncLock mClients
                ' A master accepted while Disconnect ran is closed at once.
                If mListener IsNot l Then
                    c.Close()
                    Return
                End If
                ' Added under the lock Disconnect snapshots with, so every master is closed either
                ' by Disconnect or by the check above.
                mClients.Add(c)
            End SyncLock
            ' Not awaited, so the loop goes back to accepting while this master is served, and
            ' masters are served concurrently.
            serveClient(c)
        Loop
    End Sub

    ''' <summary>
    ''' Answers one master's requests, each an MBAP header (transaction, protocol 0, length, unit)
    ''' followed by the PDU, until it closes.
    ''' </summary>
    Private Async Sub serveClient(c As TcpClient)
        ' Read while the socket is open, for the disconnect log written after Close.
        Dim remote = c.Client.RemoteEndPoint
        WriteLog(String.Format("Modbus slave {0}: master {1} connected", Name, remote), McLog.TipoLog.Debug)
        Try
            Dim s = c.GetStream()
            ' Transaction id in bytes 0-1, protocol id 2-3, length 4-5 (unit byte plus PDU), unit
            ' id 6.
            Dim header(6) As Byte
            Do While Await readExact(s, header, 7).ConfigureAwait(False)
                ' E.g. a read request of a 5-byte PDU carries length 6, so the next line allocates
                ' indexes 0 to 4.
                Dim length = CInt(header(4)) << 8 Or header(5)
                ' A nonzero protocol id, or a length leaving no function code or over 254, ends
                ' the connection instead of being answered.
                If header(2) <> 0 OrElse header(3) <> 0 OrElse length < 2 OrElse length > 254 Then Exit Do
                Dim pdu(length - 2) As Byte
                If Not Await readExact(s, pdu, pdu.Length).ConfigureAwait(False) Then Exit Do
                ' The PDU was already read, so the stream stays aligned on the next header; no
                ' answer is sent.
                If header(6) <> UnitId Then Continue Do
                Dim answer = process(pdu)
                Dim frame(6 + answer.Length) As Byte
                ' Transaction and protocol ids are echoed so the master can match the answer to
                ' its request.
                Array.Copy(header, frame, 4)
                ' Length counts the unit byte too, big-endian; e.g. a 4-byte answer to FC 3 for
                ' one register gives 00 05.
                frame(4) = CByte((answer.Length + 1) >> 8)
                frame(5) = CByte((answer.Length + 1) And &HFF)
                frame(6) = header(6)
                answer.CopyTo(frame, 7)
                ' The next header is read only after this write completes, so one master's
                ' requests are answered in order.
                Await s.WriteAsync(frame, 0, frame.Length).ConfigureAwait(False)
            Loop
        Catch ex As Exception
            ' The master closed or reset the connection, or Disconnect closed it.
        Finally
            SyncLock mClients
                mClients.Remove(c)
            End SyncLock
            c.Close()
        End Try
        WriteLog(String.Format("Modbus slave {0}: master {1} disconnected", Name, remote), McLog.TipoLog.Debug)
    End Sub

    ''' <summary>
    ''' ReadAsync may return fewer bytes than asked, so it loops; False when the master closes
    ''' before count bytes arrive, which ends serveClient's loop.
    ''' </summary>
    Private Shared Async Function readExact(s As NetworkStream, buffer As Byte(), count As Integer) As Task(Of Boolean)
        Dim read = 0
        Do While read < count
            Dim n = Await s.ReadAsync(buffer, read, count - read).ConfigureAwait(False)
            If n = 0 Then Return False
            read += n
        Loop
        Return True
    End Function
#End Region

#Region "Protocol"
    ''' <summary>
    ''' Big-endian 16-bit value, e.g. bytes 00 6B give 107.
    ''' </summary>
    Private Shared Function word(b As Byte(), i As Integer) As Integer
        Return CInt(b(i)) << 8 Or b(i + 1)
    End Function

    Private Shared Function exceptionAnswer(fc As Byte, code As Byte) As Byte()
        ' E.g. FC 3 with code 2 gives 83 02.
        Return New Byte() {CByte(fc Or &H80), code}
    End Function

    ''' <summary>The first area of that type holding the addresses first to first + count - 1.</summary>
    Private Function findArea(type As DataModel, first As Integer, count As Integer) As MemoryArea
        ' PDU addresses are 0-based like Contains' indexes, so PDU address 0 is the area's address
        ' 1.
        Return mMemoryAreas.FirstOrDefault(Function(a) a.Type = type AndAlso a.Contains(first, count))
    End Function

    ''' <summary>Answers a request PDU (function code and data) with a response PDU.</summary>
    Private Function process(pdu As Byte()) As Byte()
        ' The MBAP length check guarantees at least this byte.
        Dim fc = pdu(0)
        Try
            Select Case fc
                Case 1, 2, 3, 4
                    ' Function code, start address and quantity: exactly 5 bytes.
                    If pdu.Length <> 5 Then Return exceptionAnswer(fc, ILLEGAL_DATA_VALUE)
                    Dim first = word(pdu, 1), count = word(pdu, 3)
                    Dim bits = fc <= 2
                    ' Protocol limits keep the answer within one PDU.
                    If count < 1 OrElse count > If(bits, 2000, 125) Then Return exceptionAnswer(fc, ILLEGAL_DATA_VALUE)
                    Dim table = If(fc = 1, DataModel.Coils, If(fc = 2, DataModel.DiscreteInput, If(fc = 3, DataModel.HoldingRegister, DataModel.InputRegister)))
                    Dim area = findArea(table, first, count)
                    If area Is Nothing Then Return exceptionAnswer(fc, ILLEGAL_DATA_ADDRESS)
                    If bits Then
                        Dim values = area.ReadBits(first, count)
                        ' E.g. 10 bits need 2 data bytes: fc, byte count 2 and two data bytes, 4
                        ' in all.
                        Dim answer(1 + (count + 7) \ 8) As Byte
                        answer(1) = CByte((count + 7) \ 8)
                        For i = 0 To count - 1
                            ' Bit i goes to data byte i \ 8, bit i Mod 8 least significant first;
                            ' e.g. i = 9 is byte 1, bit 1. Unused high bits of the last byte stay
                            ' 0.
                            If values(i) Then answer(2 + i \ 8) = answer(2 + i \ 8) Or CByte(1 << (i Mod 8))
                        Next
                        answer(0) = fc
                        Return answer
                    Else
                        Dim values = area.ReadRegisters(first, count)
                        ' Function code, byte count, then each register high byte first.
                        Dim answer(1 + 2 * count) As Byte
                        answer(0) = fc
                        answer(1) = CByte(2 * count)
                        For i = 0 To count - 1
                            answer(2 + 2 * i) = CByte(values(i) >> 8)
                            answer(3 + 2 * i) = CByte(values(i) And &HFF)
                        Next
                        Return answer
                    End If

                Case 5, 6
                    If pdu.Length <> 5 Then Return exceptionAnswer(fc, ILLEGAL_DATA_VALUE)
                    Dim first = word(pdu, 1), value = word(pdu, 3)
                    ' A coil accepts only FF00 (on) and 0000 (off).
                    If fc = 5 AndAlso value <> &HFF00 AndAlso value <> 0 Then Return exceptionAnswer(fc, ILLEGAL_DATA_VALUE)
                    Dim area = findArea(If(fc = 5, DataModel.Coils, DataModel.HoldingRegister), first, 1)
                    If area Is Nothing Then Return exceptionAnswer(fc, ILLEGAL_DATA_ADDRESS)
                    If fc = 5 Then
                        area.WriteBits(first, {value = &HFF00})
                    Else
                        area.WriteRegisters(first, {CUShort(value)})
                    End If
                    ' The normal answer to FC 5 and 6 echoes the request.
                    Return pdu

                Case 15, 16
                    ' Function code, address, quantity and byte count must be present before they
                    ' are read.
                    If pdu.Length < 6 Then Return exceptionAnswer(fc, ILLEGAL_DATA_VALUE)
                    Dim first = word(pdu, 1), count = word(pdu, 3)
                    ' E.g. 10 coils need 2 bytes, 3 registers 6 bytes.
                    Dim bytes = If(fc = 15, (count + 7) \ 8, 2 * count)
                    ' The byte count field and the PDU length must both match the quantity
                    ' exactly.
                    If count < 1 OrElse count > If(fc = 15, 1968, 123) OrElse pdu(5) <> bytes OrElse pdu.Length <> 6 + bytes Then
                        Return exceptionAnswer(fc, ILLEGAL_DATA_VALUE)
                    End If
                    Dim area = findArea(If(fc = 15, DataModel.Coils, DataModel.HoldingRegister), first, count)
                    If area Is Nothing Then Return exceptionAnswer(fc, ILLEGAL_DATA_ADDRESS)
                    If fc = 15 Then
                        Dim values(count - 1) As Boolean
                        For i = 0 To count - 1
                            ' Same least-significant-first packing as reads.
                            values(i) = (pdu(6 + i \ 8) And (1 << (i Mod 8))) <> 0
                        Next
                        area.WriteBits(first, values)
                    Else
                        Dim values(count - 1) As UShort
                        For i = 0 To count - 1
                            values(i) = CUShort(word(pdu, 6 + 2 * i))
                        Next
                        area.WriteRegisters(first, values)
                    End If
                    ' Answer: function code, start address and quantity.
                    Return pdu.Take(5).ToArray()

                Case Else
                    Return exceptionAnswer(fc, ILLEGAL_FUNCTION)
            End Select
        Catch ex As Exception
            ' The master gets code 4 and the connection stays open.
            WriteLog(String.Format("Modbus slave {0}: FC {1}: {2}", Name, fc, ex.Message), McLog.TipoLog.Errore)
            Return exceptionAnswer(fc, SERVER_DEVICE_FAILURE)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Friend so areas and variables can log through their slave.
    ''' </summary>
    Friend Sub WriteLog(message As String, type As McLog.TipoLog)
        RaiseEvent Log(Me, New Global.Landador.Log.LogEventArgs(message, type))
    End Sub

    ''' <summary>
    ''' Called after a master's write and after Variable.Value is set.
    ''' </summary>
    Friend Sub OnValuesChanged()
        RaiseEvent ValuesChanged(Me, EventArgs.Empty)
    End Sub

End Class

''' <summary>
''' Aree di memoria di uno slave, keyed by Name. Adding sets each area's ModbusSlave.
''' </summary>
Public Class MemoryAreaCollection
    Inherits KeyedCollection(Of String, MemoryArea)

    Private ReadOnly mSlave As ModbusSlave

    Friend Sub New(slave As ModbusSlave)
        ' Threshold -1 never builds a key dictionary, so lookups search by each area's current
        ' Name and a renamed area is still found.
        MyBase.New(Nothing, -1)
        mSlave = slave
    End Sub

    Protected Overrides Function GetKeyForItem(item As MemoryArea) As String
        Return item.Name
    End Function

    Protected Overrides Sub InsertItem(index As Integer, item As MemoryArea)
        MyBase.InsertItem(index, item)
        ' Set after the base insert, so an insert refused for a duplicate name leaves the area's
        ' ModbusSlave as it was.
        item.ModbusSlave = mSlave
    End Sub

    Protected Overrides Sub SetItem(index As Integer, item As MemoryArea)
        MyBase.SetItem(index, item)
        item.ModbusSlave = mSlave
    End Sub
End Class

''' <summary>
''' Slave Modbus del progetto, keyed by Name.
''' </summary>
Public Class ModbusSlaves
    Inherits KeyedCollection(Of String, ModbusSlave)

    Public Sub New()
        ' As for the areas, lookups use each slave's current Name.
        MyBase.New(Nothing, -1)
    End Sub

    Protected Overrides Function GetKeyForItem(item As ModbusSlave) As String
        Return item.Name
    End Function
End Class
End Namespace
