Imports System.Globalization
Imports System.IO
Imports System.Threading

''' <summary>
''' Checks the byte-level rules of each protocol: frame building, Modbus reply checking and
''' decoding, NMEA parsing and Cygnus packet decoding. Each is called directly, without the running
''' service.
''' </summary>
Public Class ProtocolRuleTests
    <Fact>
    Public Sub FramesCarryTheCrcInEachProtocolsByteOrder()
        ' Modbus RTU sends the CRC low byte first, the Keller bus high byte first.
        Assert.Equal(New Byte() {5, 3, 0, &H10, 0, 2, &HC4, &H4A}, SensorHub.BuildFrame(5, 3, {0, &H10, 0, 2}, True))
        ' The last argument picks the CRC byte order: True puts the low byte first, as in the
        ' Modbus frame above, and False puts the high byte first; function 73 appears as &H49 in
        ' the frame.
        Assert.Equal(New Byte() {1, &H49, 1, &H50, &HD6}, SensorHub.BuildFrame(1, 73, {1}, False))
    End Sub

    <Fact>
    Public Sub ModbusRepliesAreCheckedAndDecodedInTheParametersByteOrder()
        Using peer As New RtuPeer(5)
            ' SetFloat spreads 10.0F over registers 0 and 1. Registers 10 and 11 hold the same
            ' float, 41200000 in hex, with its two words swapped, and register 12 holds 10.0 as a
            ' half float, &H4900.
            RtuPeer.SetFloat(peer.Holding(5), 0, 10.0F)
            peer.Holding(5)(10) = 0
            peer.Holding(5)(11) = &H4120
            peer.Holding(5)(12) = &H4900
            Dim hub As New SensorHub("127.0.0.1", peer.Port)
            Dim p As New Modbus.Parameter With {.Address = "0", .Repres = Modbus.Representation.Single32BitFloat, .Scale = 1, .Precis = 1}
            Dim r As New Modbus.Reading
            Try
                hub.Modbus_ReadValues(5, p, r)
                Assert.Equal("10.0", r.Value)
                hub.Modbus_ReadValues(5, New Modbus.Parameter With {.Address = "10", .Repres = Modbus.Representation.Single32BitFloat,
                                      .Endian = Modbus.Endianness.LittleEndianByteSwapped, .Scale = 2, .Offset = 1, .Precis = 1}, r)
                ' Scale is applied before the offset: 10 × 2 + 1 gives 21, where adding first
                ' would give 22. Precis sets the number of decimals shown.
                Assert.Equal("21.0", r.Value)
                hub.Modbus_ReadValues(5, New Modbus.Parameter With {.Address = "12", .Repres = Modbus.Representation.Half16BitFloat, .Scale = 1, .Precis = 2}, r)
                Assert.Equal("10.00", r.Value)

                ' A reply with a bad CRC is refused and leaves the reading as it was.
                peer.BadCrc = True
                Assert.Throws(Of InvalidDataException)(Sub() hub.Modbus_ReadValues(5, p, r))
                Assert.Equal("10.00", r.Value)

                ' An exception reply is no failure of the bus: its code becomes the reading's state.
                peer.BadCrc = False
                hub.Modbus_ReadValues(5, New Modbus.Parameter With {.Address = "63", .Repres = Modbus.Representation.Single32BitFloat}, r)
                ' The test expects register 63 to draw an exception reply from the peer, whose
                ' code ends up as IllegalAddr instead of being thrown.
                Assert.Equal(Modbus.State.IllegalAddr, r.State)
            Finally
                ' Closed in Finally, before the Using block disposes the peer, so the hub lets go
                ' of its connection even when an assertion fails.
                hub.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NmeaNumbersAndDatesDoNotDependOnTheCulture()
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' German formatting uses a comma as the decimal separator, so any parse that followed the
        ' thread culture would misread values such as 2.836.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim gga = NmeaParser.ParseNmeaFixedData(NmeaPeer.Sentence("GPGGA,203852,3739.639899,N,12208.800667,W,1,5,2.836,-9.9,M,-24.000,M,,").Trim)
            Assert.Equal(2.836F, gga.Hdop)
            Assert.Equal(-9.9F, gga.SeaLevelAltitude)
            Dim gsa = NmeaParser.ParseNmeaPrecision(NmeaPeer.Sentence("GPGSA,A,3,07,02,26,27,09,04,15,01,03,05,06,08,1.8,1.0,1.5").Trim)
            Assert.Equal(12, gsa.Satellites.Length)
            ' The twelve satellite fields keep their order and lose their leading zero: the last
            ' one, 08, becomes 8.
            Assert.Equal(8, gsa.Satellites(11))
            Assert.Equal(1.8F, gsa.Pdop)
            Dim zda = NmeaParser.ParseNmeaTimeDate(NmeaPeer.Sentence("GPZDA,235628.00,10,09,2007,00,00").Trim)
            ' ZDA gives the time, then the day, month and year: 235628.00 with 10, 09 and 2007
            ' makes 10 September 2007, 23:56:28.
            Assert.Equal(New DateTime(2007, 9, 10, 23, 56, 28), zda.UtcTime)
            ' The trailing *00 checksum is expected to fail the check.
            Assert.False(NmeaParser.ChecksumNmea("$GPGGA,203852,3739.639899,N*00"))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub NmeaSentencesWithoutAFixOrAChecksumAreReadWithoutThrowing()
        ' The checksum is optional in NMEA; a line without it fails the check.
        Assert.False(NmeaParser.ChecksumNmea("$GPGGA,203852,3739.639899,N,12208.800667,W,1,5"))
        ' A receiver without a fix sends its time and date fields empty.
        Dim gga = NmeaParser.ParseNmeaFixedData(NmeaPeer.Sentence("GPGGA,,,,,,0,00,99.99,,,,,,").Trim)
        Assert.Equal(NmeaParser.PositionFix.NotAvailable, gga.PositionFix)
        Assert.Equal(99.99F, gga.Hdop)
        Assert.False(NmeaParser.ParseNmeaPosition(NmeaPeer.Sentence("GPGLL,,,,,,V,N").Trim).IsValid)
        Dim rmc = NmeaParser.ParseNmeaSpecificData(NmeaPeer.Sentence("GPRMC,,V,,,,,,,,,,N").Trim)
        Assert.False(rmc.IsValid)
        ' The empty date field gives Date.MinValue instead of an exception.
        Assert.Equal(Date.MinValue, rmc.Date)
    End Sub

    <Fact>
    Public Sub CygnusPacketsGiveThicknessInTheChosenUnitsAndVelocity()
        Dim strength As Integer
        ' Bytes 32, 49, 50 and 53 are the ASCII characters of " 125", read at velocity 6400 as
        ' 12.5. The strength comes back through the variable passed in.
        Assert.Equal(12.5, ThicknessGauge.Decode({1, &H8, 32, 49, 50, 53, &H17}, 6400, False, strength), 6)
        Assert.Equal(2, strength)
        ' High resolution inches shown in mm, and a slower material.
        Assert.Equal(3.175, ThicknessGauge.Decode({1, &H60, 49, 50, 53, 48, &H17}, 6400, False, strength), 6)
        ' Thickness scales with the material velocity against 6400: 12.5 × 5920 / 6400 = 11.5625.
        Assert.Equal(11.5625, ThicknessGauge.Decode({1, &H8, 32, 49, 50, 53, &H17}, 5920, False, strength), 6)
        Assert.True(Double.IsNaN(ThicknessGauge.Decode({1, &H9, &H17}, 6400, False, strength)))
    End Sub
End Class
