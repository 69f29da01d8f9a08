Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Text
Imports LM = LicenseLibrary.LicenseModule

''' <summary>
''' One bus the sensors hang on: a serial port ("COM3") or a serial device server on the network
''' ("address:port") that carries the same raw serial bytes over TCP. Every protocol transaction
''' takes the bus lock, so two ticks never talk on the same bus at once.
''' </summary>
Public Class SensorHub
    Implements ICommunicationHub

    Public Enum CygnusRange
        Standard
        High
    End Enum

    Public Enum CygnusEcho
        [Single]
        Multiple
        EchoEcho
    End Enum

    Public Enum CygnusProbe
        TwinCrystal
        SingleCrystal
    End Enum

    ''' <summary>
    ''' Line speed of each protocol on a serial port; a network hub ignores it.
    ''' </summary>
    Const BAUD_RS485 As Integer = 9600
    Const BAUD_NMEA As Integer = 4800
    Const BAUD_CYGNUS As Integer = 2400
    ''' <summary>
    ''' Reply timeouts in ms: a normal read, and the shorter one used while probing addresses.
    ''' </summary>
    Const TIMEOUT_READ As Integer = 500
    Const TIMEOUT_PROBE As Integer = 150
    Const TIMEOUT_STREAM As Integer = 1500
    ''' <summary>
    ''' A wait this long (ms) for the next NMEA line means the GPS paused between bursts.
    ''' </summary>
    Const NMEA_PAUSE As Integer = 100

    Private ReadOnly serialport As SerialPort
    Private ReadOnly host As String
    Private ReadOnly hostport As Integer
    Private tcp As TcpClient
    Private ReadOnly buslock As New Object
    Private _baudrate As Integer = BAUD_RS485
    Private _readtimeout As Integer = TIMEOUT_READ
    Private _writetimeout As Integer = TIMEOUT_READ
    ''' <summary>
    ''' Last values of each mean-filtered Modbus parameter, by "slave:register".
    ''' </summary>
    Private ReadOnly meanvalues As New Dictionary(Of String, Queue(Of Double))

    ReadOnly Property PortName As String
    Property IsCapturing As Boolean
    ReadOnly Property HubTypes As New List(Of SensorHubType)
    ReadOnly Property CapturedSlaves As New List(Of ISensorBase)
    ''' <summary>
    ''' Nothing until the first open; then whether the last open or transfer worked.
    ''' </summary>
    ReadOnly Property IsActive As Boolean?

    Public Sub New(portname As String)
        _PortName = portname
        serialport = New SerialPort(portname, BAUD_RS485, Parity.None, 8, StopBits.One)
    End Sub

    Public Sub New(address As String, port As Integer)
        host = address
        hostport = port
        _PortName = address & ":" & port.ToString
    End Sub

#Region "Transport"

    Public Sub Open() Implements ICommunicationHub.Open
        Try
            If serialport IsNot Nothing Then
                serialport.ReadTimeout = _readtimeout
                serialport.WriteTimeout = _writetimeout
                serialport.Open()
            Else
                tcp?.Close()
                tcp = New TcpClient With {.NoDelay = True}
                If Not tcp.ConnectAsync(host, hostport).Wait(3000) OrElse Not tcp.Connected Then
                    tcp.Close()
                    tcp = Nothing
                    Throw New IOException("No connection to " & PortName)
                End If
            End If
            _IsActive = True
        Catch ex As Exception
            _IsActive = False
            Throw
        End Try
    End Sub

    Public Sub Close() Implements ICommunicationHub.Close
        If serialport IsNot Nothing Then
            serialport.Close()
        Else
            tcp?.Close()
            tcp = Nothing
        End If
    End Sub

    Public ReadOnly Property IsOpen As Boolean Implements ICommunicationHub.IsOpen
        Get
            If serialport IsNot Nothing Then Return serialport.IsOpen
            Return tcp IsNot Nothing AndAlso tcp.Connected
        End Get
    End Property

    Private Sub EnsureOpen()
        If Not IsOpen Then Open()
    End Sub

    Public Sub Discard() Implements ICommunicationHub.Discard
        If serialport IsNot Nothing Then
            serialport.DiscardInBuffer()
        Else
            Dim junk(1023) As Byte
            While tcp.Client.Available > 0
                tcp.GetStream.Read(junk, 0, Math.Min(junk.Length, tcp.Client.Available))
            End While
        End If
    End Sub

    ''' <summary>
    ''' Waits up to ReadTimeout for one byte. Throws TimeoutException when none comes, and
    ''' IOException (after closing) when the network peer has hung up.
    ''' </summary>
    Public Function ReadByte() As Integer Implements ICommunicationHub.ReadByte
        If serialport IsNot Nothing Then Return serialport.ReadByte()
        If Not tcp.Client.Poll(_readtimeout * 1000, SelectMode.SelectRead) Then Throw New TimeoutException()
        If tcp.Client.Available = 0 Then
            Close()
            _IsActive = False
            Throw New IOException(PortName & " closed")
        End If
        Return tcp.GetStream.ReadByte()
    End Function

    Private Function ReadBytes(count As Integer) As Byte()
        Dim result(count - 1) As Byte
        For i = 0 To count - 1
            result(i) = CByte(ReadByte())
        Next
        Return result
    End Function

    Public Function ReadLine() As String Implements ICommunicationHub.ReadLine
        Return ReadTo(vbLf).TrimEnd(vbCr(0))
    End Function

    Public Function ReadTo(value As String) As String Implements ICommunicationHub.ReadTo
        Dim text As New StringBuilder
        Do
            text.Append(ChrW(ReadByte()))
        Loop Until text.Length >= value.Length AndAlso text.ToString(text.Length - value.Length, value.Length) = value
        Return text.ToString(0, text.Length - value.Length)
    End Function

    Public Function ReadToEnd() As String Implements ICommunicationHub.ReadToEnd
        Dim text As New StringBuilder
        While Available
            text.Append(ChrW(ReadByte()))
        End While
        Return text.ToString
    End Function

    Public Sub Write(buffer() As Byte, offset As Integer, count As Integer) Implements ICommunicationHub.Write
        If serialport IsNot Nothing Then
            serialport.Write(buffer, offset, count)
        Else
            tcp.GetStream.Write(buffer, offset, count)
        End If
    End Sub

    Public ReadOnly Property Available As Boolean Implements ICommunicationHub.Available
        Get
            If serialport IsNot Nothing Then Return serialport.BytesToRead > 0
            Return tcp IsNot Nothing AndAlso tcp.Client.Available > 0
        End Get
    End Property

    Public Property BaudRate As Integer Implements ICommunicationHub.BaudRate
        Get
            Return _baudrate
        End Get
        Set(value As Integer)
            _baudrate = value
            If serialport IsNot Nothing Then serialport.BaudRate = value
        End Set
    End Property

    Public Property ReadTimeout As Integer Implements ICommunicationHub.ReadTimeout
        Get
            Return _readtimeout
        End Get
        Set(value As Integer)
            _readtimeout = value
            If serialport IsNot Nothing Then serialport.ReadTimeout = value
        End Set
    End Property

    Public Property WriteTimeout As Integer Implements ICommunicationHub.WriteTimeout
        Get
            Return _writetimeout
        End Get
        Set(value As Integer)
            _writetimeout = value
            If serialport IsNot Nothing Then serialport.WriteTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the bus if needed and sets the line for one protocol.
    ''' </summary>
    Private Sub Prepare(baud As Integer, timeout As Integer)
        EnsureOpen()
        If BaudRate <> baud Then BaudRate = baud
        ReadTimeout = timeout
    End Sub

#End Region

#Region "Frames"

    ''' <summary>
    ''' CRC-16 with the reflected polynomial 0xA001 and start value 0xFFFF, shared by Modbus RTU
    ''' and the Keller bus. The two differ only in the order the CRC bytes are sent.
    ''' </summary>
    Friend Shared Function Crc16(data() As Byte, count As Integer) As UShort
        Dim crc As Integer = &HFFFF
        For i = 0 To count - 1
            crc = crc Xor data(i)
            For b = 0 To 7
                If (crc And 1) <> 0 Then crc = (crc >> 1) Xor &HA001 Else crc >>= 1
            Next
        Next
        Return CUShort(crc)
    End Function

    ''' <summary>
    ''' address, function, data, then the CRC: low byte first for Modbus, high byte first for
    ''' Keller.
    ''' </summary>
    Friend Shared Function BuildFrame(address As Integer, func As Byte, data() As Byte, crclowfirst As Boolean) As Byte()
        Dim frame(data.Length + 3) As Byte
        frame(0) = CByte(address)
        frame(1) = func
        data.CopyTo(frame, 2)
        Dim crc = Crc16(frame, data.Length + 2)
        frame(data.Length + 2) = CByte(If(crclowfirst, crc And &HFF, crc >> 8))
        frame(data.Length + 3) = CByte(If(crclowfirst, crc >> 8, crc And &HFF))
        Return frame
    End Function

    ''' <summary>
    ''' Sends one request and reads one reply frame. The reply's data (after the function code,
    ''' without CRC) is returned; an exception reply returns Nothing and its code. Throws on a
    ''' timeout, a CRC that does not match, or a reply from another address or function.
    ''' replylength gives the data length of a normal reply; -1 means it follows in a count byte.
    ''' </summary>
    Private Function Transaction(address As Integer, func As Byte, data() As Byte, replylength As Integer, crclowfirst As Boolean, baud As Integer, timeout As Integer, ByRef exceptioncode As Integer) As Byte()
        SyncLock buslock
            Prepare(baud, timeout)
            Discard()
            Dim request = BuildFrame(address, func, data, crclowfirst)
            Write(request, 0, request.Length)

            Dim frame As New List(Of Byte)(ReadBytes(2))
            If (frame(1) And &H80) <> 0 Then
                frame.AddRange(ReadBytes(3))
            ElseIf replylength < 0 Then
                frame.Add(CByte(ReadByte()))
                frame.AddRange(ReadBytes(frame(2) + 2))
            Else
                frame.AddRange(ReadBytes(replylength + 2))
            End If
            Return CheckFrame(frame.ToArray, address, func, crclowfirst, exceptioncode)
        End SyncLock
    End Function

    ''' <summary>
    ''' Checks a whole reply frame as Transaction describes and returns its data.
    ''' </summary>
    Friend Shared Function CheckFrame(frame() As Byte, address As Integer, func As Byte, crclowfirst As Boolean, ByRef exceptioncode As Integer) As Byte()
        Dim n = frame.Length
        Dim crc = Crc16(frame, n - 2)
        Dim received As Integer = If(crclowfirst, frame(n - 2) Or (CInt(frame(n - 1)) << 8), (CInt(frame(n - 2)) << 8) Or frame(n - 1))
        If received <> crc Then Throw New InvalidDataException("CRC error")
        If frame(0) <> address OrElse (frame(1) And &H7F) <> func Then Throw New InvalidDataException("Unexpected reply")
        If (frame(1) And &H80) <> 0 Then
            exceptioncode = frame(2)
            Return Nothing
        End If
        exceptioncode = 0
        Return frame.Skip(2).Take(n - 4).ToArray
    End Function

#End Region

#Region "Modbus RTU"

    ''' <summary>
    ''' Register classes a Modbus parameter's Type names, with their read function codes.
    ''' </summary>
    Friend Enum ModbusRegister
        Coil = 1
        DiscreteInput = 2
        HoldingRegister = 3
        InputRegister = 4
    End Enum

    Friend Shared Function RegisterOf(p As Modbus.Parameter) As ModbusRegister
        Select Case p.Type?.Replace(" ", "").ToLowerInvariant
            Case "coil" : Return ModbusRegister.Coil
            Case "discreteinput" : Return ModbusRegister.DiscreteInput
            Case "inputregister" : Return ModbusRegister.InputRegister
            Case Else : Return ModbusRegister.HoldingRegister
        End Select
    End Function

    ''' <summary>
    ''' The parameter's Address text, decimal or hex ("0x10").
    ''' </summary>
    Friend Shared Function StartOf(p As Modbus.Parameter) As Integer
        Dim a = If(p.Address, "0").Trim
        If a.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then Return Convert.ToInt32(a.Substring(2), 16)
        Return Integer.Parse(a, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Registers (or bits for coils and discrete inputs) the parameter spans.
    ''' </summary>
    Friend Shared Function CountOf(p As Modbus.Parameter) As Integer
        If RegisterOf(p) = ModbusRegister.Coil OrElse RegisterOf(p) = ModbusRegister.DiscreteInput Then Return Math.Max(1, CInt(p.Count))
        Select Case p.Repres
            Case Modbus.Representation.Single32BitFloat, Modbus.Representation.Signed32BitInteger, Modbus.Representation.Unsigned32BitInteger
                Return 2
            Case Modbus.Representation.Double64BitFloat, Modbus.Representation.Signed64BitInteger, Modbus.Representation.Unsigned64BitInteger
                Return 4
            Case Modbus.Representation.StringASCII
                Return Math.Max(1, CInt(p.Count))
            Case Else
                Return 1
        End Select
    End Function

    Private Shared Function Word(value As Integer) As Byte()
        Return {CByte((value >> 8) And &HFF), CByte(value And &HFF)}
    End Function

    ''' <summary>
    ''' Puts register bytes into big-endian order (ABCD) from the device's order; applied twice
    ''' it gives back the device's order.
    ''' </summary>
    Friend Shared Function Reorder(raw() As Byte, endian As Modbus.Endianness) As Byte()
        Dim b = raw.ToArray
        Select Case endian
            Case Modbus.Endianness.LittleEndian
                Array.Reverse(b)
            Case Modbus.Endianness.BigEndianByteSwapped
                For i = 0 To b.Length - 2 Step 2
                    Dim t = b(i) : b(i) = b(i + 1) : b(i + 1) = t
                Next
            Case Modbus.Endianness.LittleEndianByteSwapped
                Array.Reverse(b)
                For i = 0 To b.Length - 2 Step 2
                    Dim t = b(i) : b(i) = b(i + 1) : b(i + 1) = t
                Next
        End Select
        Return b
    End Function

    ''' <summary>
    ''' IEEE 754 half precision to Single (net48 has no System.Half).
    ''' </summary>
    Friend Shared Function HalfToSingle(h As Integer) As Single
        Dim sign = If((h And &H8000) <> 0, -1.0F, 1.0F)
        Dim exponent = (h >> 10) And &H1F
        Dim fraction = h And &H3FF
        If exponent = 0 Then Return sign * CSng(fraction / 1024.0 * Math.Pow(2, -14))
        If exponent = 31 Then Return If(fraction = 0, sign * Single.PositiveInfinity, Single.NaN)
        Return sign * CSng((1 + fraction / 1024.0) * Math.Pow(2, exponent - 15))
    End Function

    ''' <summary>
    ''' The number the register bytes hold, before Scale and Offset.
    ''' </summary>
    Friend Shared Function RawNumber(p As Modbus.Parameter, raw() As Byte) As Double
        Dim le = Reorder(raw, p.Endian)
        Array.Reverse(le)
        Select Case p.Repres
            Case Modbus.Representation.Half16BitFloat : Return HalfToSingle(BitConverter.ToUInt16(le, 0))
            Case Modbus.Representation.Signed16BitInteger : Return BitConverter.ToInt16(le, 0)
            Case Modbus.Representation.Unsigned16BitInteger : Return BitConverter.ToUInt16(le, 0)
            Case Modbus.Representation.Single32BitFloat : Return BitConverter.ToSingle(le, 0)
            Case Modbus.Representation.Signed32BitInteger : Return BitConverter.ToInt32(le, 0)
            Case Modbus.Representation.Unsigned32BitInteger : Return BitConverter.ToUInt32(le, 0)
            Case Modbus.Representation.Double64BitFloat : Return BitConverter.ToDouble(le, 0)
            Case Modbus.Representation.Signed64BitInteger : Return BitConverter.ToInt64(le, 0)
            Case Modbus.Representation.Unsigned64BitInteger : Return BitConverter.ToUInt64(le, 0)
            Case Else : Return If(raw.Any(Function(x) x <> 0), 1, 0)
        End Select
    End Function

    ''' <summary>
    ''' Fills a reading from the bytes read or written: RawData as hex text, Value as an
    ''' invariant number (raw * Scale + Offset with Precis decimals) or the ASCII text.
    ''' </summary>
    Private Sub FillReading(slave As Integer, p As Modbus.Parameter, raw() As Byte, ByRef r As Modbus.Reading)
        r._rawdata = BitConverter.ToString(raw).Replace("-", "")
        r._state = Modbus.State.Valid
        Dim inv = Globalization.CultureInfo.InvariantCulture
        If RegisterOf(p) = ModbusRegister.Coil OrElse RegisterOf(p) = ModbusRegister.DiscreteInput Then
            Dim bits As ULong = 0
            For i = 0 To Math.Min(raw.Length, 8) - 1
                bits = bits Or (CULng(raw(i)) << (8 * i))
            Next
            bits = bits And (If(CountOf(p) >= 64, ULong.MaxValue, (1UL << CountOf(p)) - 1UL))
            r._value = bits.ToString(inv)
        ElseIf p.Repres = Modbus.Representation.StringASCII Then
            Dim swapped = If(p.Endian = Modbus.Endianness.BigEndianByteSwapped OrElse p.Endian = Modbus.Endianness.LittleEndianByteSwapped,
                             Reorder(raw, Modbus.Endianness.BigEndianByteSwapped), raw)
            r._value = Encoding.ASCII.GetString(swapped).TrimEnd(ChrW(0), " "c)
        Else
            Dim value = RawNumber(p, raw)
            If p.Repres <> Modbus.Representation.Boolean Then value = value * p.Scale + p.Offset
            If p.MeanFilter Then
                SyncLock meanvalues
                    Dim key = slave.ToString & ":" & p.Address
                    If Not meanvalues.ContainsKey(key) Then meanvalues(key) = New Queue(Of Double)
                    meanvalues(key).Enqueue(value)
                    If meanvalues(key).Count > 5 Then meanvalues(key).Dequeue()
                    value = meanvalues(key).Average
                End SyncLock
            End If
            r._value = value.ToString("F" & Math.Max(0, p.Precis).ToString, inv)
        End If
    End Sub

    ''' <summary>
    ''' A slave counts as present when it answers a holding-register read at all, an
    ''' exception reply included.
    ''' </summary>
    Friend Function Modbus_Detect(address As Integer, Optional timeout As Integer = TIMEOUT_READ) As Boolean
        Try
            Transaction(address, CByte(ModbusRegister.HoldingRegister), {0, 0, 0, 1}, -1, True, BAUD_RS485, timeout, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads one parameter into r. An exception reply sets r's State to its code and returns;
    ''' a timeout or a bad frame throws, and r is left as it was.
    ''' </summary>
    Friend Sub Modbus_ReadValues(address As Integer, p As Modbus.Parameter, ByRef r As Modbus.Reading)
        Dim code As Integer
        Dim data = Transaction(address, CByte(RegisterOf(p)), Word(StartOf(p)).Concat(Word(CountOf(p))).ToArray, -1, True, BAUD_RS485, TIMEOUT_READ, code)
        If data Is Nothing Then
            r._state = CType(code, Modbus.State)
            r._value = String.Empty
            Return
        End If
        FillReading(address, p, data.Skip(1).ToArray, r)
    End Sub

    ''' <summary>
    ''' Writes value as the parameter's raw register content (its low bytes, in the parameter's
    ''' byte order), or as on/off for a coil. Inputs cannot be written.
    ''' </summary>
    Friend Sub Modbus_WriteValues(address As Integer, p As Modbus.Parameter, ByRef r As Modbus.Reading, value As ULong)
        Dim reg = RegisterOf(p)
        Dim start = StartOf(p)
        Dim count = CountOf(p)
        Dim code As Integer
        Dim data() As Byte
        Dim raw() As Byte
        If reg = ModbusRegister.DiscreteInput OrElse reg = ModbusRegister.InputRegister Then
            Throw New InvalidOperationException("Read-only register")
        ElseIf reg = ModbusRegister.Coil Then
            raw = {CByte(If(value <> 0, 1, 0))}
            data = Transaction(address, 5, Word(start).Concat({CByte(If(value <> 0, &HFF, 0)), CByte(0)}).ToArray, 4, True, BAUD_RS485, TIMEOUT_READ, code)
        Else
            Dim be(2 * count - 1) As Byte
            For i = 0 To be.Length - 1
                be(be.Length - 1 - i) = CByte(If(i < 8, (value >> (8 * i)) And &HFFUL, 0UL))
            Next
            raw = Reorder(be, p.Endian)
            If count = 1 Then
                data = Transaction(address, 6, Word(start).Concat(raw).ToArray, 4, True, BAUD_RS485, TIMEOUT_READ, code)
            Else
                data = Transaction(address, 16, Word(start).Concat(Word(count)).Concat({CByte(raw.Length)}).Concat(raw).ToArray, 4, True, BAUD_RS485, TIMEOUT_READ, code)
            End If
        End If
        If data Is Nothing Then
            r._state = CType(code, Modbus.State)
            Return
        End If
        FillReading(address, p, raw, r)
    End Sub

#End Region

#Region "Keller"

    ''' <summary>
    ''' Keller bus function 48: wakes and identifies the transmitter. True when it answers.
    ''' </summary>
    Friend Function Keller_Initialize(address As Integer, Optional timeout As Integer = TIMEOUT_READ) As Boolean
        Try
            Return Transaction(address, 48, {}, 6, False, BAUD_RS485, timeout, 0) IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keller bus function 73: one channel as a float (1 = pressure in bar, 4 = temperature in
    ''' degrees C). Exception 32 means the transmitter was just powered up: it is initialized
    ''' and asked once more. Other exceptions throw.
    ''' </summary>
    Friend Function Keller_ReadChannel(address As Integer, channel As Byte) As Double
        For attempt = 1 To 2
            Dim code As Integer
            Dim data = Transaction(address, 73, {channel}, 5, False, BAUD_RS485, TIMEOUT_READ, code)
            If data IsNot Nothing Then
                Dim le = data.Take(4).Reverse.ToArray
                Return BitConverter.ToSingle(le, 0)
            End If
            If code <> 32 OrElse Not Keller_Initialize(address) Then Exit For
        Next
        Throw New InvalidDataException("Keller read failed")
    End Function

#End Region

#Region "SatSystems"

    ''' <summary>
    ''' Unit texts of the SatSystems unit codes, by code.
    ''' </summary>
    Friend Shared ReadOnly SatSystemsUnits() As String = {"", "°C", "pH2", "pO2", "ppO2", "Vol", "Depth", "TIDV", "Unit8", "Unit9", "Pressure", "Depth2", "Unit12", "Unit13", "Unit14", "Unit15"}

    ''' <summary>
    ''' The analyser's input registers (function 4) from 0: four 32-bit floats (big-endian), the
    ''' four unit codes, then the alarm, muted-alarm and status bit fields.
    ''' </summary>
    Friend Function SatSystems_Read(address As Integer, Optional timeout As Integer = TIMEOUT_READ) As GasAnalyzer_Data
        Dim code As Integer
        Dim data = Transaction(address, CByte(ModbusRegister.InputRegister), {0, 0, 0, 15}, -1, True, BAUD_RS485, timeout, code)
        If data Is Nothing OrElse data(0) <> 30 Then Throw New InvalidDataException("SatSystems read failed")
        Dim reg = Function(i As Integer) (CInt(data(1 + 2 * i)) << 8) Or data(2 + 2 * i)
        Dim value = Function(i As Integer) CDbl(BitConverter.ToSingle({data(4 + 4 * i), data(3 + 4 * i), data(2 + 4 * i), data(1 + 4 * i)}, 0))
        Dim unit = Function(i As Integer) If(reg(8 + i) < SatSystemsUnits.Length, SatSystemsUnits(reg(8 + i)), "")
        Return New GasAnalyzer_Data With {.Date = Now, .Address = address,
            .Value1 = value(0), .Unit1 = unit(0), .Value2 = value(1), .Unit2 = unit(1),
            .Value3 = value(2), .Unit3 = unit(2), .Value4 = value(3), .Unit4 = unit(3),
            .Alarms = CUShort(reg(12)), .MutedAlarms = CUShort(reg(13)), .Statuses = CUShort(reg(14))}
    End Function

#End Region

#Region "Streams"

    ''' <summary>
    ''' One burst of NMEA sentences: a GPS sends its sentences together, then pauses. Lines up
    ''' to the first pause are skipped (the burst may have been joined in the middle); the lines
    ''' that start with "$" are then taken up to the next pause. Throws when nothing comes.
    ''' </summary>
    Friend Function Nmea_ReadBurst(Optional timeout As Integer = TIMEOUT_STREAM) As List(Of String)
        SyncLock buslock
            Prepare(BAUD_NMEA, timeout)
            Discard()
            Dim lines As New List(Of String)
            Dim inburst = False
            Dim started = Now
            Do
                Dim waited = Now
                Dim first As Integer
                Try
                    first = ReadByte()
                Catch ex As TimeoutException
                    If lines.Count > 0 Then Exit Do
                    Throw
                End Try
                If (Now - waited).TotalMilliseconds > NMEA_PAUSE Then
                    If lines.Count > 0 Then Exit Do
                    inburst = True
                End If
                Dim line = (ChrW(first) & ReadLine()).Trim
                If inburst AndAlso line.StartsWith("$") Then lines.Add(line)
            Loop While (Now - started).TotalMilliseconds < 2 * timeout
            Return lines
        End SyncLock
    End Function

    ''' <summary>
    ''' One Cygnus gauge packet: 0x01, status, then either four ASCII digits and 0x17 or just
    ''' 0x17. Bytes before a start byte are skipped. Throws when none comes within the timeout.
    ''' </summary>
    Friend Function Cygnus_ReadPacket(Optional timeout As Integer = TIMEOUT_STREAM) As Byte()
        SyncLock buslock
            Prepare(BAUD_CYGNUS, timeout)
            Discard()
            Dim started = Now
            Do
                If ReadByte() = &H1 Then
                    Dim packet As New List(Of Byte) From {&H1, CByte(ReadByte())}
                    Do
                        packet.Add(CByte(ReadByte()))
                    Loop Until packet.Last = &H17 OrElse packet.Count = 7
                    If packet.Last = &H17 AndAlso (packet.Count = 3 OrElse packet.Count = 7) Then Return packet.ToArray
                End If
            Loop While (Now - started).TotalMilliseconds < timeout
            Throw New TimeoutException()
        End SyncLock
    End Function

#End Region

#Region "Slaves"

    ''' <summary>
    ''' The hub type each sensor type needs, and the licence option it is sold under (Keller
    ''' needs none; Lorrotro is gated by SM_Unlocked_Lorrotro and never sits on a hub).
    ''' </summary>
    Friend Shared Function HubTypeOf(t As SensorTypes) As SensorHubType
        Select Case t
            Case SensorTypes.Keller : Return SensorHubType.KellerDepthmeter
            Case SensorTypes.SatSystems : Return SensorHubType.SatSystemsGasAnalyzer
            Case SensorTypes.Lorrotro : Return SensorHubType.LorrotroGasAnalyzer
            Case SensorTypes.NmeaPos : Return SensorHubType.NmeaPositioningDevice
            Case SensorTypes.Cygnus : Return SensorHubType.CygnusThicknessGauge
            Case Else : Return SensorHubType.ModbusGeneric
        End Select
    End Function

    Friend Shared Function Unlocked(t As SensorTypes) As Boolean
        Select Case t
            Case SensorTypes.Keller : Return True
            Case SensorTypes.SatSystems : Return LM.LM_Unlocked_SatSystems
            Case SensorTypes.NmeaPos : Return LM.LM_Unlocked_GPS
            Case SensorTypes.Cygnus : Return LM.LM_Unlocked_Cygnus
            Case SensorTypes.Modbus : Return LM.LM_Unlocked_Modbus
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Whether a sensor of this type answers on this hub at this address (NMEA and Cygnus
    ''' devices have none: any valid stream counts). Never throws.
    ''' </summary>
    Private Function Probe(t As SensorTypes, address As Integer) As Boolean
        Try
            Select Case t
                Case SensorTypes.Keller : Return Keller_Initialize(address, TIMEOUT_PROBE)
                Case SensorTypes.Modbus : Return Modbus_Detect(address, TIMEOUT_PROBE)
                Case SensorTypes.SatSystems : SatSystems_Read(address, TIMEOUT_PROBE) : Return True
                Case SensorTypes.NmeaPos : Return Nmea_ReadBurst().Any(Function(l) NmeaParser.ChecksumNmea(l))
                Case SensorTypes.Cygnus : Cygnus_ReadPacket() : Return True
            End Select
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Probes this hub for every licensed type asked for (Nothing means all): Keller 1..99,
    ''' Modbus and SatSystems 1..254, one listen for NMEA and Cygnus streams. Each probe adds
    ''' StepSize to the scan progress. A known hub keeps the hub types it had. A hub with none
    ''' is closed: the module drops it, and its port must be free for the next sweep.
    ''' </summary>
    Friend Sub ListAllSlaves(results As List(Of SlaveSensor), hubfound As Boolean, types() As SensorTypes, scan As ScanningData)
        If Not hubfound Then HubTypes.Clear()
        EnsureOpen()
        For Each t In If(types, {SensorTypes.Keller, SensorTypes.Modbus, SensorTypes.NmeaPos, SensorTypes.SatSystems, SensorTypes.Cygnus})
            If Not Unlocked(t) Then Continue For
            Dim addresses As IEnumerable(Of Integer)
            Select Case t
                Case SensorTypes.Keller : addresses = Enumerable.Range(1, 99)
                Case SensorTypes.Modbus, SensorTypes.SatSystems : addresses = Enumerable.Range(1, 254)
                Case Else : addresses = {-1}
            End Select
            For Each a In addresses
                If Probe(t, a) Then
                    SyncLock results
                        results.Add(New SlaveSensor With {.Address = a, .Serial = If(a = -1, PortName, Nothing), .Type = t})
                    End SyncLock
                    If Not HubTypes.Contains(HubTypeOf(t)) Then HubTypes.Add(HubTypeOf(t))
                End If
                scan.ScanProgress_Local += scan.StepSize
            Next
        Next
        If HubTypes.Count = 0 Then Close()
    End Sub

    ''' <summary>
    ''' Looks for each disconnected sensor on this hub; a sensor that answers gets this hub as
    ''' its Master and is listed in CapturedSlaves. A positioning device is looked for only on
    ''' the port its Serial names. A hub that no sensor answered on is closed, as in ListAllSlaves.
    ''' </summary>
    Friend Sub CaptureSlaves(sensors As List(Of ISensorBase))
        CapturedSlaves.Clear()
        EnsureOpen()
        For Each s In sensors.ToList
            If s.Type = SensorTypes.NmeaPos AndAlso s.Serial <> PortName Then Continue For
            If s.Type = SensorTypes.Lorrotro OrElse s.Address < -1 Then Continue For
            If Probe(s.Type, s.Address) Then
                s.Master = Me
                CapturedSlaves.Add(s)
                If Not HubTypes.Contains(HubTypeOf(s.Type)) Then HubTypes.Add(HubTypeOf(s.Type))
            End If
        Next
        If HubTypes.Count = 0 Then Close()
    End Sub

#End Region

End Class
