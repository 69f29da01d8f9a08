' Parses NMEA 0183 text lines from a GPS receiver into typed structures, and separately converts a
' coordinate into a map tile position. ParseNmeaPacket splits a block of text into lines and picks
' a parser from the three letters after the talker prefix. It collects each parser's result in a
' list of Object. Each parser splits its line on commas, checks the sentence type and the checksum
' through ChecksumNmea, and otherwise yields a default-valued structure, or for the satellites sub
' leaves its argument untouched. Satellite-in-view lines are merged through a caller-held
' NmeaSatellites passed by reference, and CoordinatesToTile shares no state with the parsers.
Imports System.Globalization

Public Class NmeaParser

    Const MAX_LATITUDE As Double = 85.0511287798
    Const TILE_MAGIC As Double = 2.495320233665337E-08
    Const EARTH_RADIUS As Integer = 6378137

    ''' <summary>
    ''' Filled by ParseNmeaTimeDate from a ZDA line; LocalZoneHours and LocalZoneMinutes are the raw
    ''' fields 5 and 6.
    ''' </summary>
    Public Structure NmeaTimeDate
        Public UtcTime As DateTime ' Coordinated Universal Time
        Public Millis As Short ' GPS time in milliseconds since the last full second
        Public LocalZoneHours As Byte ' Offsets from UTC
        Public LocalZoneMinutes As Byte
    End Structure

    ''' <summary>
    ''' Filled by ParseNmeaFixedData from a GGA line; the two unit strings hold the raw unit letters
    ''' of fields 10 and 12.
    ''' </summary>
    Public Structure NmeaFixedData
        Public UtcTime As DateTime ' Coordinated Universal Time
        Public Latitude As Double ' in decimal degrees
        Public Longitude As Double ' in decimal degrees
        Public PositionFix As PositionFix ' 1: GPS valid fix, 2: DGPS valid fix
        Public SatellitesCount As Integer ' Number of satellites being tracked
        Public Hdop As Single ' Horizontal Dilution of Precision (HDOP)
        Public SeaLevelAltitude As Single
        Public SeaLevelAltitudeUnit As String
        Public GeoIdSeparation As Single
        Public GeoIdSeparationUnit As String
    End Structure

    ''' <summary>
    ''' Filled by ParseNmeaSpecificData from an RMC line; [Date] joins the ddmmyy field with the
    ''' time of day from UtcTime.
    ''' </summary>
    Public Structure NmeaSpecificData
        Public UtcTime As DateTime ' Coordinated Universal Time
        Public IsValid As Boolean
        Public Latitude As Double ' in decimal degrees
        Public Longitude As Double ' in decimal degrees
        Public KnotsSpeed As Single
        Public Heading As Single
        Public [Date] As DateTime
        Public Declination As Single
    End Structure

    ''' <summary>
    ''' Filled by ParseNmeaPrecision from a GSA line; Satellites keeps one entry per satellite slot,
    ''' with 0 where the slot is empty.
    ''' </summary>
    Public Structure NmeaPrecision
        Public PrimaryMode As Char
        Public SecondaryMode As SecondaryMode
        Public Satellites() As Integer
        Public Pdop As Single
        Public Hdop As Single
        Public Vdop As Single
    End Structure

    ''' <summary>
    ''' Built by ParseNmeaSatellites; SatellitesCount is kept equal to the length of Satellite and
    ''' marks where the next GSV line is appended.
    ''' </summary>
    Public Structure NmeaSatellites
        Public SatellitesCount As Integer
        Public Satellite() As NmeaSatellite
    End Structure

    Public Structure NmeaSatellite
        Public SatelliteId As Integer
        Public Elevation As Integer
        Public Azimuth As Integer
        Public Snr As Integer
    End Structure

    ''' <summary>
    ''' Filled by ParseNmeaPosition from a GLL line; IsValid is true only when the status field is
    ''' "A".
    ''' </summary>
    Public Structure NmeaPosition
        Public Latitude As Double ' in decimal degrees
        Public Longitude As Double ' in decimal degrees
        Public UtcTime As DateTime
        Public IsValid As Boolean
    End Structure

    ''' <summary>
    ''' Values are cast straight from the GGA quality field, so a number outside 0 to 6 still
    ''' converts but matches no named member.
    ''' </summary>
    Public Enum PositionFix As Integer
        NotAvailable = 0
        GpsValidFix = 1
        DiffGpsValidFix = 2
        NotSupported1 = 3
        NotSupported2 = 4
        NotSupported3 = 5
        DeadReckValidFix = 6
    End Enum

    ''' <summary>
    ''' Cast straight from GSA field 2.
    ''' </summary>
    Public Enum SecondaryMode As Integer
        FixNotAvailable = 1
        TwoDimPosition = 2
        ThreeDimPosition = 3
    End Enum

    ''' <summary>
    ''' Filled by ParseNmeaSpeedDirection from a VTG line; the two Boolean flags record whether the
    ''' unit letters were "T" and "M".
    ''' </summary>
    Public Structure NmeaSpeedDirection
        Public Heading As Single ' Degrees relative to the true north
        Public HasReference As Boolean ' "T" confirms that the reference is *true north*
        Public Declination As Single ' Degrees relative to the magnetic north
        Public Magnetic As Boolean ' "M" confirms that the declination is magnetic north
        Public KnotsSpeed As Single ' measured in nautical miles per hour
        Public KphSpeed As Single ' measured in kilometers per hour
    End Structure

    ''' <summary>
    ''' As set by CoordinatesToTile: X and Y are tile indices at zoom Z, W and H are the pixel
    ''' offset inside that tile, and S is the tile edge in pixels.
    ''' </summary>
    Public Structure Tile
        Public X As Integer
        Public Y As Integer
        Public Z As Integer
        Public W As Integer
        Public H As Integer
        Public S As Integer
    End Structure

    Public Shared Function CoordinatesToTile(ByVal Latitude As Double, ByVal Longitude As Double, ByVal Zoom As Integer, ByVal Size As Integer) As Tile
        ' This code is a VB.NET port of code given in wiki article http://en.wikipedia.org/wiki/Slippy_map_tilenames
        Dim returnValue As New Tile
        Dim degToRad As Double = Math.PI / 180.0R

        ' The shift is done in Integer, so n is the tile count per axis, 2 to the power Zoom, only
        ' for Zoom 0 through 30.
        Dim n As Double = (1 << Zoom)
        ' Maps longitude -180..180 linearly onto 0..n tiles.
        Dim lonTile As Double = ((Longitude + 180.0R) / 360.0R) * n
        ' Mercator projection: ln(tan φ + 1/cos φ)/π is 0 at the equator, so latitude 0 gives n/2,
        ' and northern latitudes give smaller values. At ±90 degrees the tangent diverges and the
        ' result is not finite.
        Dim latTile As Double = (1.0R - (Math.Log(Math.Tan(degToRad * Latitude) + (1 / Math.Cos(degToRad * Latitude))) / Math.PI)) / 2.0R * n

        ' The fractional part of the tile coordinate, scaled by Size, is the pixel offset.
        ' Example: Longitude 90, Latitude 0, Zoom 2, Size 256 gives n = 4, lonTile = 3.0 and
        ' latTile = 2.0, so X = 3, Y = 2, W = 0, H = 0.
        returnValue.W = CInt(Size * (lonTile - Math.Floor(lonTile)))
        returnValue.H = CInt(Size * (latTile - Math.Floor(latTile)))
        returnValue.S = Size
        ' Math.Floor returns Double, which is narrowed implicitly to the Integer fields.
        returnValue.X = Math.Floor(lonTile)
        returnValue.Y = Math.Floor(latTile)
        returnValue.Z = Zoom

        Return returnValue
    End Function

    Friend Shared Function ChecksumNmea(ByVal Data As String) As Boolean
        ' The source data for the checksum are all of the characters after the $ and before the *
        ' The hex checksum result comes after the * optional field delimiter
        If String.IsNullOrEmpty(Data) Or Data.Length < 10 Then Return False
        ' XOR of the characters from index 1, just after "$", up to index Length-4. When the line
        ' ends in "*hh", that is the last character before "*".
        Dim checksum As Integer = 0
        For i As Integer = 1 To Data.Length - 4
            checksum = checksum Xor Asc(Data.Chars(i))
        Next
        ' A line whose last two characters are not hex digits, such as one sent without the
        ' optional checksum, fails the check.
        Dim sent As Integer
        ' The last two characters are read as a hexadecimal byte and compared with the computed
        ' XOR.
        Return Integer.TryParse(Data.Substring(Data.Length - 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, sent) AndAlso sent = checksum
    End Function


    ''' <summary>
    ''' Without a declared return type the function returns Object; the value is always a List(Of
    ''' Object) holding one entry per recognised line.
    ''' </summary>
    Friend Shared Function ParseNmeaPacket(ByVal Data As String)
        ' This function can deserialize a combination of packets
        Dim list As New List(Of Object)
        ' A Nothing input yields a list with a single True rather than an empty list.
        If Data Is Nothing Then
            list.Add(True)
            Return list
        End If
        ' CRLF and lone CR are both turned into LF first, so the split handles any line ending
        ' without leaving empty or CR-terminated pieces.
        For Each nmeaItem As String In Data?.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(vbLf)
            ' Lines under 10 characters are skipped; this matches the minimum ChecksumNmea
            ' accepts, and it also keeps Substring(3, 3) in range.
            If nmeaItem.Length < 10 Then Continue For
            ' Characters 3 to 5 follow "$" and the two-letter talker ID, so "$GPGGA" and "$GNGGA"
            ' both select the GGA parser.
            Select Case nmeaItem.Substring(3, 3)
                Case "GGA"
                    list.Add(ParseNmeaFixedData(nmeaItem))
                Case "GLL"
                    list.Add(ParseNmeaPosition(nmeaItem))
                Case "GSA"
                    list.Add(ParseNmeaPrecision(nmeaItem))
                Case "GSV"
                    ' A fresh accumulator is used for each GSV line, so each list entry holds only
                    ' that line's satellites. A line with message number above 1 is appended to an
                    ' empty set starting at count 0.
                    Dim sats As New NmeaSatellites
                    ParseNmeaSatellites(nmeaItem, sats)
                    list.Add(sats)
                Case "RMC"
                    list.Add(ParseNmeaSpecificData(nmeaItem))
                Case "VTG"
                    list.Add(ParseNmeaSpeedDirection(nmeaItem))
                Case "ZDA"
                    list.Add(ParseNmeaTimeDate(nmeaItem))
                Case Else
                    ' Unknown or unimplemented
                    ' Still CRC check in order to get signal/health status.
                    If ChecksumNmea(nmeaItem) Then
                        list.Add(True)
                    End If
            End Select
        Next
        Return list
    End Function

    Friend Shared Function ParseNmeaFixedData(ByVal Data As String) As NmeaFixedData
        Dim result As NmeaFixedData
        Dim sentence() As String = Split(Data, ",")
        ' Field 0 is "$" plus talker plus type, so characters 3 to 5 give the type. Both the type
        ' and the checksum must match before any field is read.
        If sentence(0).Substring(3, 3) = "GGA" AndAlso ChecksumNmea(Data) Then
            'Eg-> $GPGGA,203852,3739.639899,N,12208.800667,W,1,5,2.836,-9.9,M,-24.000,M,,*47
            ' 0    1       2             3   4             5   6 7     8     9  10  11   12,13,14
            '           |--------offset pos--------|
            '                     ddmm.mmmmm         ddmm.mmmmm 
            'Parse Time
            ' A receiver without a fix may send the time field empty; the time is then left unset.
            If sentence(1) <> "" Then result.UtcTime = New DateTime(1970, 1, 1, Integer.Parse(sentence(1).Substring(0, 2)), Integer.Parse(sentence(1).Substring(2, 2)), Integer.Parse(sentence(1).Substring(4, 2))).ToLongTimeString
            'Parse Latitude
            Dim decimalPointIndex As Integer = sentence(2).IndexOf(".")
            If decimalPointIndex <> -1 Then
                ' Degrees are everything before the last two digits ahead of the decimal point,
                ' and minutes are the rest divided by 60. Example: "3739.639899" gives 37 +
                ' 39.639899/60 ≈ 37.660665. With "S", l1 is -37, so the result is -37 - 0.660665.
                Dim l1 As Double = Double.Parse(sentence(2).Substring(0, decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) * If(sentence(3) = "S", -1, 1)
                Dim l2 As Double = Double.Parse(sentence(2).Substring(decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) / 60.0R
                result.Latitude = If(sentence(3) = "S", l1 - l2, l1 + l2)
            End If
            'Parse Longitude
            decimalPointIndex = sentence(4).IndexOf(".")
            If decimalPointIndex <> -1 Then
                Dim l1 As Double = Double.Parse(sentence(4).Substring(0, decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) * If(sentence(5) = "W", -1, 1)
                Dim l2 As Double = Double.Parse(sentence(4).Substring(decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) / 60.0R
                result.Longitude = If(sentence(5) = "W", l1 - l2, l1 + l2)
            End If
            'Parse Quality indicator for GPS fix
            result.PositionFix = CType(Integer.Parse(sentence(6)), PositionFix)
            'Parse Number of satellites being tracked
            result.SatellitesCount = Integer.Parse(sentence(7))
            'Parse Horizontal dilution of position
            Single.TryParse(sentence(8), NumberStyles.Float, CultureInfo.InvariantCulture, result.Hdop)
            'Parse Altitude, Geodial Separations
            Single.TryParse(sentence(9), NumberStyles.Float, CultureInfo.InvariantCulture, result.SeaLevelAltitude) : result.SeaLevelAltitudeUnit = sentence(10) 'in meters
            ' Field 12 is split on "*" so that any checksum text attached to it is not kept as
            ' part of the unit.
            Single.TryParse(sentence(11), NumberStyles.Float, CultureInfo.InvariantCulture, result.GeoIdSeparation) : result.GeoIdSeparationUnit = Split(sentence(12), "*")?(0) 'in meters
            Return result
        Else
            ' A Structure-typed function returning Nothing gives the default structure with all
            ' fields zero or Nothing, not a null reference.
            Return Nothing
        End If
    End Function

    Friend Shared Function ParseNmeaPosition(ByVal Data As String) As NmeaPosition
        Dim result As NmeaPosition
        Dim sentence() As String = Split(Data, ",")
        ' GLL carries latitude in fields 1-2 and longitude in fields 3-4; the conversion is the
        ' same degrees-plus-minutes/60 rule as in the GGA parser.
        If sentence(0).Substring(3, 3) = "GLL" AndAlso ChecksumNmea(Data) Then
            'Eg> $GPGLL,3723.2475,N,12158.3416,W,161229.487,A
            ' 0  1	     2  3	     4  5               6
            '      ddmm.mmmmm  ddmm.mmmmm               ??????

            'Parse Latitude
            Dim decimalPointIndex As Integer = sentence(1).IndexOf(".")
            If decimalPointIndex <> -1 Then
                Dim l1 As Double = Double.Parse(sentence(1).Substring(0, decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) * If(sentence(2) = "S", -1, 1)
                Dim l2 As Double = Double.Parse(sentence(1).Substring(decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) / 60.0R
                result.Latitude = If(sentence(2) = "S", l1 - l2, l1 + l2)
            End If
            'Parse Longitude
            decimalPointIndex = sentence(3).IndexOf(".")
            If decimalPointIndex <> -1 Then
                Dim l1 As Double = Double.Parse(sentence(3).Substring(0, decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) * If(sentence(4) = "W", -1, 1)
                Dim l2 As Double = Double.Parse(sentence(3).Substring(decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) / 60.0R
                result.Longitude = If(sentence(4) = "W", l1 - l2, l1 + l2)
            End If
            'Parse Time
            If sentence(5) <> "" Then result.UtcTime = New DateTime(1970, 1, 1, Integer.Parse(sentence(5).Substring(0, 2)), Integer.Parse(sentence(5).Substring(2, 2)), Integer.Parse(sentence(5).Substring(4, 2))).ToLongTimeString
            ' The checksum suffix is removed before comparing, so "A*hh" still counts as valid.
            result.IsValid = Split(sentence(6), "*")?(0) = "A"
            Return result
        Else
            Return Nothing
        End If
    End Function

    Friend Shared Function ParseNmeaPrecision(ByVal Data As String) As NmeaPrecision
        Dim result As NmeaPrecision
        Dim sentence() As String = Split(Data, ",")
        If sentence(0).Substring(3, 3) = "GSA" AndAlso ChecksumNmea(Data) Then
            'Eg-> $GPGSA,A,3,07,02,26,27,09,04,15,,,,,,1.8,1.0,1.5*33
            ' 0  1  2  3  4  5  6  7  8  9  10 11 12 13 14 15 16 17 18
            '              Major axis ->Minor axis of error ellipse
            'Parse primary mode 
            result.PrimaryMode = CChar(sentence(1))
            'Parse secondary mode
            result.SecondaryMode = CType(Integer.Parse(sentence(2)), SecondaryMode)
            ' The satellite slots are taken as everything between field 2 and the last three
            ' fields. Example: the sample line splits into 18 fields, giving indices 0..11 that
            ' read fields 3..14. Empty slots fail TryParse and stay 0.
            ReDim result.Satellites(0 To sentence.Length - 7)
            For s As Integer = 0 To sentence.Length - 7
                Integer.TryParse(sentence(3 + s), result.Satellites(s))
            Next
            'Parse dilution  of position
            Single.TryParse(sentence(sentence.Length - 3), NumberStyles.Float, CultureInfo.InvariantCulture, result.Pdop)
            'Parse horizontal dilution of position
            Single.TryParse(sentence(sentence.Length - 2), NumberStyles.Float, CultureInfo.InvariantCulture, result.Hdop)
            'Parse vertical dilution of position
            Single.TryParse(sentence(sentence.Length - 1).Split("*"c)(0), NumberStyles.Float, CultureInfo.InvariantCulture, result.Vdop)
            Return result
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The ByRef argument is an accumulator. Message number 1 replaces its satellites, and any
    ''' other message number appends to them, so a multi-line GSV group must be passed in order with
    ''' the same variable.
    ''' </summary>
    Friend Shared Sub ParseNmeaSatellites(ByVal Data As String, ByRef NmeaSatellites As NmeaSatellites)
        Dim sentence() As String = Split(Data, ",")
        Dim result As New NmeaSatellites,
            sat As New NmeaSatellite
        If sentence(0).Substring(3, 3) = "GSV" AndAlso ChecksumNmea(Data) Then
            'Eg-> $GPGSV,1,1,13,02,02,213,,03,-3,000,,11,00,159,,14,38,110,,16,9,310,42,18,61,078,43*70
            ' 0  1 2  3 4  5   6  7, 8  9  10   11 12 13  14  15 16 17 18  19
            '    | Message #      | 4 Satellites                           |
            'Parse number of satellites
            result.SatellitesCount = (sentence.Length - 4) / 4
            ReDim result.Satellite(-1 + result.SatellitesCount)
            'Parse each satellite data
            For s As Integer = 0 To result.SatellitesCount - 1
                'Parse satellite ID#
                Integer.TryParse(sentence(4 + s * 4), sat.SatelliteId)
                'Parse elevation in degrees between 0 and 90
                Integer.TryParse(sentence(5 + s * 4), sat.Elevation)
                'Parse azimuth in degrees from true north, between 0 and 359
                Integer.TryParse(sentence(6 + s * 4), sat.Azimuth)
                'Parse SNR between 0 and 99
                Integer.TryParse(sentence(7 + s * 4).Split("*"c)(0), sat.Snr)
                ' NmeaSatellite is a Structure, so this stores a copy, and reusing sat on the next
                ' pass does not change earlier entries.
                result.Satellite(s) = sat
            Next
            ' Field 2 is the message number within the GSV group; Integer.Parse throws if it is
            ' empty or not numeric.
            If Integer.Parse(sentence(2)) = 1 Then
                NmeaSatellites.Satellite = result.Satellite
                NmeaSatellites.SatellitesCount = result.Satellite.Length
            Else
                Dim position As Integer = NmeaSatellites.SatellitesCount
                ' Array.Resize on a Nothing array creates a new one, so appending also works on a
                ' fresh accumulator.
                Array.Resize(NmeaSatellites.Satellite, position + result.Satellite.Length)
                Array.Copy(result.Satellite, 0, NmeaSatellites.Satellite, position, result.Satellite.Length)
                NmeaSatellites.SatellitesCount += result.Satellite.Length
            End If
        End If
    End Sub

    Friend Shared Function ParseNmeaSpecificData(ByVal Data As String) As NmeaSpecificData
        Dim result As NmeaSpecificData
        Dim sentence() As String = Split(Data, ",")
        If sentence(0).Substring(3, 3) = "RMC" AndAlso ChecksumNmea(Data) Then
            'Eg-> $GPRMC,171215.36,A,3733.1972,N,12204.9209,W,0.798,328.83,091007,16.8,E,D
            'Eg-> $GPRMC,203851,A,3739.6399,N,12208.8007,W,0.053,,280717,,,D*64

            'Parse time
            ' A receiver without a fix may send the time field empty; the time is then left unset.
            If sentence(1) <> "" Then result.UtcTime = New DateTime(1970, 1, 1, Integer.Parse(sentence(1).Substring(0, 2)), Integer.Parse(sentence(1).Substring(2, 2)), Integer.Parse(sentence(1).Substring(4, 2))).ToLongTimeString
            ' The status field is compared after removing any "*hh" suffix; only "A" sets IsValid.
            result.IsValid = Split(sentence(2), "*")?(0) = "A"
            'Parse Latitude
            Dim decimalPointIndex As Integer = sentence(3).IndexOf(".")
            If decimalPointIndex <> -1 Then
                Dim l1 As Double = Double.Parse(sentence(3).Substring(0, decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) * If(sentence(4) = "S", -1, 1)
                Dim l2 As Double = Double.Parse(sentence(3).Substring(decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) / 60.0R
                result.Latitude = If(sentence(4) = "S", l1 - l2, l1 + l2)
            End If
            'Parse Longitude
            decimalPointIndex = sentence(5).IndexOf(".")
            If decimalPointIndex <> -1 Then
                Dim l1 As Double = Double.Parse(sentence(5).Substring(0, decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) * If(sentence(6) = "W", -1, 1)
                Dim l2 As Double = Double.Parse(sentence(5).Substring(decimalPointIndex - 2), NumberStyles.Any, CultureInfo.InvariantCulture) / 60.0R
                result.Longitude = If(sentence(6) = "W", l1 - l2, l1 + l2)
            End If
            Single.TryParse(sentence(7), NumberStyles.Float, CultureInfo.InvariantCulture, result.KnotsSpeed)
            Single.TryParse(sentence(8), NumberStyles.Float, CultureInfo.InvariantCulture, result.Heading)
            ' Field 9 is ddmmyy, and the year is formed by prefixing "20" to its last two digits.
            ' The string parts are converted implicitly to Integer, and the time of day is copied
            ' from UtcTime, so it stays midnight when the time field was empty.
            If sentence(9) <> "" Then result.Date = New DateTime("20" & sentence(9).Substring(4, 2), sentence(9).Substring(2, 2), sentence(9).Substring(0, 2), result.UtcTime.Hour, result.UtcTime.Minute, result.UtcTime.Second)
            ' Only the numeric declination is read; the direction letter in field 11 is not
            ' applied to its sign.
            Single.TryParse(sentence(10), NumberStyles.Float, CultureInfo.InvariantCulture, result.Declination)
            Return result
        Else
            Return Nothing
        End If
    End Function

    Friend Shared Function ParseNmeaSpeedDirection(ByVal Data As String) As NmeaSpeedDirection
        Dim result As NmeaSpeedDirection
        Dim sentence() As String = Split(Data, ",")
        If sentence(0).Substring(3, 3) = "VTG" AndAlso ChecksumNmea(Data) Then
            'Eg-> $GPVTG,328.830,T,348.830,M,000.798,N,001.484,K,D*35
            'Parse course
            Single.TryParse(sentence(1), NumberStyles.Float, CultureInfo.InvariantCulture, result.Heading)
            'Parse subsequent T is true north
            result.HasReference = (sentence(2) = "T")
            'Parse magnectic course
            Single.TryParse(sentence(3), NumberStyles.Float, CultureInfo.InvariantCulture, result.Declination)
            result.Magnetic = (sentence(4) = "M")
            'Parse speed at knots
            Single.TryParse(sentence(5), NumberStyles.Float, CultureInfo.InvariantCulture, result.KnotsSpeed)
            'Parse speed at Kph
            Single.TryParse(sentence(7), NumberStyles.Float, CultureInfo.InvariantCulture, result.KphSpeed)
            Return result
        Else
            Return Nothing
        End If
    End Function

    Friend Shared Function ParseNmeaTimeDate(ByVal Data As String) As NmeaTimeDate
        Dim result As NmeaTimeDate
        Dim sentence() As String = Split(Data, ",")
        If sentence(0).Substring(3, 3) = "ZDA" AndAlso ChecksumNmea(Data) Then
            'Eg-> $GPZDA,235628.00,10,09,2007,00,00*64
            'Parse time
            result.UtcTime = New DateTime(Integer.Parse(sentence(4).Substring(0, 4)),
                                          Integer.Parse(sentence(3).Substring(0, 2)),
                                          Integer.Parse(sentence(2).Substring(0, 2)),
                                          Integer.Parse(sentence(1).Substring(0, 2)),
                                          Integer.Parse(sentence(1).Substring(2, 2)),
                                          Integer.Parse(sentence(1).Substring(4, 2)))
            'Parse millis
            result.Millis = If(sentence(1).Length > 6, Integer.Parse(sentence(1).Substring(7).PadRight(3, "0"c).Substring(0, 3)), 0)
            'Parse local zone hours
            result.LocalZoneHours = Byte.Parse(sentence(5).Substring(0, 2))
            'Parse local zone minutes
            result.LocalZoneMinutes = Byte.Parse(sentence(6).Substring(0, 2))
            Return result
        Else
            ' As in the other parsers, this yields the zero-filled default structure, which
            ' ParseNmeaPacket still adds to its list.
            Return Nothing
        End If
    End Function

End Class
