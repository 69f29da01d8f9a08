' Stand-in device peers (devices are not rebuilt), started by the tests that need them. Each listens on loopback at a
' port the OS picks and answers as the device would, working its replies out from the request
' and from the values it holds.

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading


''' <summary>
''' A serial device server on 127.0.0.1: one thread per connection runs Talk.
''' </summary>
Public MustInherit Class TcpPeer
    Implements IDisposable

    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly clients As New List(Of TcpClient)
    ''' <summary>
    ''' While set, requests are read and not answered.
    ''' </summary>
    Public Property Silent As Boolean

    Protected Sub New()
        listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub AcceptLoop()
        Try
            Do
                Dim c = listener.AcceptTcpClient()
                SyncLock clients
                    clients.Add(c)
                End SyncLock
                Dim t As New Thread(Sub()
                                        Try
                                            Talk(c.GetStream)
                                        Catch ex As Exception
                                        End Try
                                    End Sub) With {.IsBackground = True}
                t.Start()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Protected MustOverride Sub Talk(s As NetworkStream)

    Protected Shared Function ReadExactly(s As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = s.Read(buffer, got, count - got)
            If n = 0 Then Throw New EndOfStreamException()
            got += n
        End While
        Return buffer
    End Function

    ''' <summary>
    ''' CRC-16/MODBUS (polynomial 0xA001 reflected, start 0xFFFF).
    ''' </summary>
    Public Shared Function Crc(data As IEnumerable(Of Byte)) As Integer
        Dim value = &HFFFF
        For Each b In data
            value = value Xor b
            For i = 1 To 8
                value = If((value And 1) = 1, (value >> 1) Xor &HA001, value >> 1)
            Next
        Next
        Return value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
        SyncLock clients
            clients.ForEach(Sub(c) c.Close())
        End SyncLock
    End Sub
End Class

''' <summary>
''' Modbus RTU slaves (a SatSystems analyser is one too): holding and input registers per
''' slave address, functions 3, 4, 6 and 16; other functions get exception 1, registers past
''' the table exception 2. Frames with a bad CRC or for other slaves get no answer.
''' </summary>
Public Class RtuPeer
    Inherits TcpPeer

    Public ReadOnly Holding As New Dictionary(Of Integer, UShort())
    Public ReadOnly Inputs As New Dictionary(Of Integer, UShort())
    ''' <summary>
    ''' Sends every reply with its CRC bytes swapped.
    ''' </summary>
    Public Property BadCrc As Boolean

    Public Sub New(ParamArray slaves() As Integer)
        For Each slave In slaves
            Holding(slave) = New UShort(63) {}
            Inputs(slave) = New UShort(63) {}
        Next
    End Sub

    Public Shared Sub SetFloat(table() As UShort, register As Integer, value As Single)
        Dim b = BitConverter.GetBytes(value)
        table(register) = CUShort(b(3)) << 8 Or b(2)
        table(register + 1) = CUShort(b(1)) << 8 Or b(0)
    End Sub

    Protected Overrides Sub Talk(s As NetworkStream)
        Do
            Dim frame As New List(Of Byte)(ReadExactly(s, 2))
            Select Case frame(1)
                Case 1 To 6
                    frame.AddRange(ReadExactly(s, 6))
                Case 15, 16
                    frame.AddRange(ReadExactly(s, 5))
                    frame.AddRange(ReadExactly(s, frame(6) + 2))
                Case Else
                    Continue Do
            End Select
            Dim n = frame.Count
            If Crc(frame.Take(n - 2)) <> (frame(n - 2) Or CInt(frame(n - 1)) << 8) Then Continue Do
            If Silent OrElse Not Holding.ContainsKey(frame(0)) Then Continue Do

            Dim reply As New List(Of Byte) From {frame(0), frame(1)}
            Dim start = CInt(frame(2)) << 8 Or frame(3)
            Dim count = CInt(frame(4)) << 8 Or frame(5)
            Dim table = If(frame(1) = 4, Inputs(frame(0)), Holding(frame(0)))
            If frame(1) <> 3 AndAlso frame(1) <> 4 AndAlso frame(1) <> 6 AndAlso frame(1) <> 16 Then
                reply = New List(Of Byte) From {frame(0), CByte(frame(1) Or &H80), 1}
            ElseIf start + If(frame(1) = 6, 1, count) > table.Length Then
                reply = New List(Of Byte) From {frame(0), CByte(frame(1) Or &H80), 2}
            ElseIf frame(1) = 6 Then
                table(start) = CUShort(count)
                reply.AddRange(frame.Skip(2).Take(4))
            ElseIf frame(1) = 16 Then
                For i = 0 To count - 1
                    table(start + i) = CUShort(CInt(frame(7 + 2 * i)) << 8 Or frame(8 + 2 * i))
                Next
                reply.AddRange(frame.Skip(2).Take(4))
            Else
                reply.Add(CByte(2 * count))
                For i = start To start + count - 1
                    reply.Add(CByte(table(i) >> 8))
                    reply.Add(CByte(table(i) And &HFF))
                Next
            End If
            Dim c = Crc(reply)
            reply.Add(CByte(If(BadCrc, c >> 8, c And &HFF)))
            reply.Add(CByte(If(BadCrc, c And &HFF, c >> 8)))
            s.Write(reply.ToArray, 0, reply.Count)
        Loop
    End Sub
End Class

''' <summary>
''' A Keller Series 30 pressure transmitter on the bus: function 48 (initialise), 73 (read
''' channel 1 pressure in bar, 4 temperature in degrees C). The CRC goes high byte first.
''' </summary>
Public Class KellerPeer
    Inherits TcpPeer

    Public ReadOnly Address As Integer
    Public Property Pressure As Single
    Public Property Temperature As Single

    Public Sub New(address As Integer, pressure As Single, temperature As Single)
        Me.Address = address
        Me.Pressure = pressure
        Me.Temperature = temperature
    End Sub

    Protected Overrides Sub Talk(s As NetworkStream)
        Do
            Dim frame As New List(Of Byte)(ReadExactly(s, 2))
            Select Case frame(1)
                Case 48 : frame.AddRange(ReadExactly(s, 2))
                Case 73 : frame.AddRange(ReadExactly(s, 3))
                Case Else : Continue Do
            End Select
            Dim n = frame.Count
            If Crc(frame.Take(n - 2)) <> (CInt(frame(n - 2)) << 8 Or frame(n - 1)) Then Continue Do
            If Silent OrElse frame(0) <> Address Then Continue Do

            Dim reply As New List(Of Byte) From {frame(0), frame(1)}
            If frame(1) = 48 Then
                reply.AddRange({5, 20, 24, 10, 0, 0})
            ElseIf frame(2) = 1 OrElse frame(2) = 4 Then
                reply.AddRange(BitConverter.GetBytes(If(frame(2) = 1, Pressure, Temperature)).Reverse)
                reply.Add(0)
            Else
                reply = New List(Of Byte) From {frame(0), CByte(frame(1) Or &H80), 3}
            End If
            Dim c = Crc(reply)
            reply.Add(CByte(c >> 8))
            reply.Add(CByte(c And &HFF))
            s.Write(reply.ToArray, 0, reply.Count)
        Loop
    End Sub
End Class

''' <summary>
''' A device that only transmits: Burst() is written every Interval ms.
''' </summary>
Public MustInherit Class StreamPeer
    Inherits TcpPeer

    Public Property Interval As Integer = 250

    Protected MustOverride Function Burst() As Byte()

    Protected Overrides Sub Talk(s As NetworkStream)
        Do
            If Not Silent Then
                Dim b = Burst()
                s.Write(b, 0, b.Length)
            End If
            Thread.Sleep(Interval)
        Loop
    End Sub
End Class

''' <summary>
''' An NMEA 0183 GPS at a fixed position: GGA, GSA, two GSV parts, RMC, VTG and ZDA each burst,
''' with their XOR checksums and CRLF.
''' </summary>
Public Class NmeaPeer
    Inherits StreamPeer

    Public Property Latitude As Double
    Public Property Longitude As Double
    Public Property Hdop As Double = 2.836

    Public Shared Function Sentence(body As String) As String
        Dim sum = 0
        For Each ch In body
            sum = sum Xor AscW(ch)
        Next
        Return "$" & body & "*" & sum.ToString("X2") & vbCrLf
    End Function

    Private Shared Function Angle(value As Double, digits As String) As String
        Dim a = Math.Abs(value)
        Return (Math.Floor(a) * 100 + (a - Math.Floor(a)) * 60).ToString(digits, Globalization.CultureInfo.InvariantCulture)
    End Function

    Protected Overrides Function Burst() As Byte()
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Dim t = Date.UtcNow
        Dim lat = Angle(Latitude, "0000.000000") & "," & If(Latitude < 0, "S", "N")
        Dim lon = Angle(Longitude, "00000.000000") & "," & If(Longitude < 0, "W", "E")
        Dim text = Sentence("GPGGA," & t.ToString("HHmmss") & "," & lat & "," & lon & ",1,8," & Hdop.ToString(inv) & ",-9.9,M,-24.000,M,,") &
            Sentence("GPGSA,A,3,07,02,26,27,09,04,15,01,03,05,06,08,1.8,1.0,1.5") &
            Sentence("GPGSV,2,1,08,07,02,213,30,02,13,000,31,26,00,159,32,27,38,110,33") &
            Sentence("GPGSV,2,2,08,09,09,310,42,04,61,078,43,15,10,100,20,01,20,200,21") &
            Sentence("GPRMC," & t.ToString("HHmmss") & ",A," & lat & "," & lon & ",0.053,,"  & t.ToString("ddMMyy") & ",,,D") &
            Sentence("GPVTG,328.830,T,348.830,M,000.798,N,001.484,K,D") &
            Sentence("GPZDA," & t.ToString("HHmmss") & ".00," & t.ToString("dd,MM,yyyy") & ",00,00")
        Return Encoding.ASCII.GetBytes(text)
    End Function
End Class

''' <summary>
''' A Cygnus thickness gauge: 0x01, status, four ASCII digits, 0x17; or 0x01, status, 0x17
''' when Digits is Nothing (no reading, status bit 0).
''' </summary>
Public Class CygnusPeer
    Inherits StreamPeer

    Public Property Status As Byte
    Public Property Digits As String

    Protected Overrides Function Burst() As Byte()
        If Digits Is Nothing Then Return {1, CByte(Status Or 1), &H17}
        Return {CByte(1), Status}.Concat(Encoding.ASCII.GetBytes(Digits.PadLeft(4))).Concat({CByte(&H17)}).ToArray
    End Function
End Class

''' <summary>
''' A Lorrotro network gas sensor on its own loopback address: broadcasts its reading over UDP
''' and, asked "DataReq" on TCP port 5021, answers with its serial number.
''' </summary>
Public Class LorrotroPeer
    Implements IDisposable

    Private ReadOnly ip As IPAddress
    Private ReadOnly serial As String
    Private ReadOnly listener As TcpListener
    Private ReadOnly udp As UdpClient

    Public Sub New(address As String, serialnumber As String)
        ip = IPAddress.Parse(address)
        serial = serialnumber
        listener = New TcpListener(ip, 5021)
        ' A run just before leaves the port in TIME_WAIT.
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        udp = New UdpClient(New IPEndPoint(ip, 0))
        Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                Using c = listener.AcceptTcpClient(), s = c.GetStream
                    Dim request = Encoding.UTF8.GetString(ReadSome(s))
                    If request = "DataReq" Then
                        Dim reply = Encoding.UTF8.GetBytes("<SDADatagram><SerialNumber>" & serial & "</SerialNumber></SDADatagram>")
                        s.Write(reply, 0, reply.Length)
                        ReadSome(s)
                    End If
                End Using
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function ReadSome(s As NetworkStream) As Byte()
        Dim buffer(255) As Byte
        Dim n = s.Read(buffer, 0, buffer.Length)
        Return buffer.Take(n).ToArray
    End Function

    Public Sub Broadcast(reading As Double, measurand As String, units As String, pressurembar As Double)
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Dim xml = "<NetworkSensorData><WorkingReading>" & reading.ToString(inv) & "</WorkingReading><SensorMeasurand>" & measurand &
            "</SensorMeasurand><WorkingUnits>" & units & "</WorkingUnits><PressureMbar>" & pressurembar.ToString(inv) & "</PressureMbar></NetworkSensorData>"
        Dim data = Encoding.UTF8.GetBytes(xml)
        udp.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, 900))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
        udp.Close()
    End Sub
End Class
