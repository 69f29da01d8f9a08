' Presents an IPositioningDevice, read through NmeaParser types, to the view as position,
' movement, fix quality, satellites, UTC time and a map image around the current location. The
' constructor subscribes to the device's NewReading and NewStatus events. Each reading
' re-announces the text properties but re-announces MapTile only when latitude or longitude
' changed, because building the map reads four JPEG files. Getters read the device live and fall
' back to SpecificData when a primary field is zero or NaN. Two commands step MapZoom within 1 to
' 7, and Disconnect detaches the handlers.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports SensorsLibrary

Public Class PositioningDevice_ViewModel
    Inherits SelectableObject_ViewModel
    Implements ISensor_ViewModel

#Region "DECLARATIONS"

    Private _PositioningDevice As IPositioningDevice
    ''' <summary>
    ''' Limits the missing-maps dialog to one appearance per instance, even though MapTile is
    ''' rebuilt many times.
    ''' </summary>
    Private _blnMapPathErrorShown As Boolean = False
    ''' <summary>
    ''' Each command calls a private zoom method and ignores its command parameter.
    ''' </summary>
    Private _MapZoomDecreaseCommand As New SimpleCommand(Sub(x) DoMapZoomDecrease())
    Private _MapZoomIncreaseCommand As New SimpleCommand(Sub(x) DoMapZoomIncrease())

#End Region

#Region "CONSTRUCTOR"
    ''' <summary>
    ''' Constructor for the PositioningDevice_ViewModel class
    ''' </summary>
    ''' <param name="positioningdevice">the IPositioningDevice sensor to be used by this viewmodel</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef positioningdevice As IPositioningDevice)
        ' check the sensor is valid
        If positioningdevice Is Nothing Then Throw New Exception

        ' make the sensor accessible through the PositioningDevice property
        _PositioningDevice = positioningdevice

        ' subscribe to the sensor events
        AddHandler positioningdevice.NewReading, AddressOf Handle_NewReading
        AddHandler positioningdevice.NewStatus, AddressOf Handle_NewStatus
    End Sub

#End Region

    Public ReadOnly Property PositioningDevice As IPositioningDevice
        Get
            Return _PositioningDevice
        End Get
    End Property

#Region "PROPERTIES"
    Public ReadOnly Property IsActive As Boolean
        Get
            If Me.PositioningDevice.Status = DeviceStatus.Active Then Return True Else Return False
        End Get
    End Property


    Public Property DeviceAddress As String Implements ISensor_ViewModel.DeviceAddress
        Get
            ' This device type has no address, so the getter returns Nothing and assignments are
            ' discarded.
            Return Nothing
        End Get

        Set(value As String)
        End Set
    End Property

    Public Property DeviceName As String Implements ISensor_ViewModel.DeviceName
        Get
            Return PositioningDevice.DeviceName
        End Get

        Set(value As String)
            PositioningDevice.DeviceName = value
            NotifyPropertyChanged(NameOf(Me.DeviceName))
        End Set
    End Property

    Public ReadOnly Property Status As String Implements ISensor_ViewModel.Status
        Get
            Return PositioningDevice.Status.ToString
        End Get
    End Property

    Public Property DevicePort As String
        Get
            ' Port text is shown only when the device has a Master, and the value shown then is
            ' the device's Serial.
            If PositioningDevice.Master IsNot Nothing Then Return PositioningDevice.Serial Else Return String.Empty
        End Get
        Set(value As String)

        End Set
    End Property

    Public ReadOnly Property Latitude As Double
        Get
            ' A latitude of exactly 0 is taken as "not yet filled", so the value from SpecificData
            ' is used instead. A position exactly on the equator also takes this branch.
            If PositioningDevice.Position.Latitude = 0 Then
                Return PositioningDevice.SpecificData.Latitude
            Else
                Return PositioningDevice.Position.Latitude
            End If

        End Get

    End Property

    Public ReadOnly Property Longitude As Double
        Get
            ' Same zero-means-unfilled fallback as Latitude, applied to longitude.
            If PositioningDevice.Position.Longitude = 0 Then
                Return PositioningDevice.SpecificData.Longitude
            Else
                Return PositioningDevice.Position.Longitude
            End If

        End Get

    End Property

    Public ReadOnly Property Movement As String

        Get
            Dim strHedng As String

            ' A heading of 0 falls back to SpecificData.Heading, and the degrees resource is
            ' appended in either case.
            If PositioningDevice.SpeedDirection.Heading <> 0 Then
                strHedng = PositioningDevice.SpeedDirection.Heading.ToString
            Else
                strHedng = PositioningDevice.SpecificData.Heading.ToString
            End If

            strHedng &= My.Resources.LL_Degrees

            Dim strSpeed As String
            ' If either speed from SpeedDirection is NaN, only the knots speed from SpecificData
            ' is shown. Otherwise km/h and knots appear together, joined by resource labels.
            If Double.IsNaN(PositioningDevice.SpeedDirection.KphSpeed) Or Double.IsNaN(PositioningDevice.SpeedDirection.KnotsSpeed) Then
                strSpeed = PositioningDevice.SpecificData.KnotsSpeed.ToString & My.Resources.LL_knots
            Else
                strSpeed = PositioningDevice.SpeedDirection.KphSpeed.ToString & My.Resources.LL_KmperH & PositioningDevice.SpeedDirection.KnotsSpeed.ToString & My.Resources.LL_knots
            End If

            Return strSpeed & My.Resources.LL_Course_upper & strHedng

        End Get
    End Property

    Public ReadOnly Property Position As String
        Get
            Dim strAltitude As String = String.Empty

            ' The altitude part is added when either the value is non-zero or a unit string
            ' exists, so an altitude of 0 with a unit is still shown.
            If PositioningDevice.FixedData.SeaLevelAltitude <> 0 Or PositioningDevice.FixedData.SeaLevelAltitudeUnit <> String.Empty Then
                strAltitude = My.Resources.LL_Altitude & PositioningDevice.FixedData.SeaLevelAltitude.ToString & PositioningDevice.FixedData.SeaLevelAltitudeUnit
            End If

            ' Both coordinates use a numeric format string taken from resources, which therefore
            ' controls the displayed precision.
            Dim strCoordinates As String = Latitude.ToString(My.Resources.LL_Doubles) & " " & Longitude.ToString(My.Resources.LL_Doubles)

            Return strCoordinates & strAltitude

        End Get
    End Property

    Public ReadOnly Property Precision As String
        Get
            Dim strHDOP As String
            ' A lower dilution of precision is a better fix. Cases are tested in order and the
            ' first match wins. The band is chosen from Precision.Hdop while the text shows
            ' FixedData.Hdop. Example: 3.5 skips the first band and lands in the <= 4 band; NaN
            ' matches no comparison and falls to Case Else.
            Select Case PositioningDevice.Precision.Hdop

                Case <= 2
                    strHDOP = My.Resources.LL_Excellent & PositioningDevice.FixedData.Hdop.ToString & My.Resources.LL_meters

                Case <= 4
                    strHDOP = My.Resources.LL_HighPrecision & PositioningDevice.FixedData.Hdop.ToString & My.Resources.LL_meters

                Case <= 6
                    strHDOP = My.Resources.LL_Moderate & PositioningDevice.FixedData.Hdop.ToString & My.Resources.LL_meters

                Case <= 8
                    strHDOP = My.Resources.LL_Fair & PositioningDevice.FixedData.Hdop.ToString & My.Resources.LL_meters

                Case Else
                    strHDOP = My.Resources.LL_No & PositioningDevice.FixedData.Hdop.ToString & My.Resources.LL_meters

            End Select

            Dim strPrecision As String
            ' Only the 2D and 3D secondary modes produce a fix label; every other mode reads as no
            ' fix.
            Select Case PositioningDevice.Precision.SecondaryMode

                Case NmeaParser.SecondaryMode.TwoDimPosition
                    strPrecision = My.Resources.LL_2DFix

                Case NmeaParser.SecondaryMode.ThreeDimPosition
                    strPrecision = My.Resources.LL_3DFix

                Case Else
                    strPrecision = My.Resources.LL_Nofix

            End Select

            Return strPrecision & " " & strHDOP

        End Get
    End Property

    Public ReadOnly Property PrintableSatellites As String
        Get
            ' A null satellite collection returns an empty string. A non-null but empty collection
            ' falls through to the "no satellites" resource text at the end.
            If PositioningDevice.Satellites.Satellite Is Nothing Then Return String.Empty

            Dim strOut As String = String.Empty

            For Each satel As NmeaParser.NmeaSatellite In PositioningDevice.Satellites.Satellite
                ' Each satellite adds one line holding its id, azimuth, elevation and
                ' signal-to-noise ratio, separated by resource punctuation and ended with the
                ' newline resource.
                strOut &= My.Resources.LL_No & satel.SatelliteId.ToString & My.Resources.LL_colon_space
                strOut &= My.Resources.LL_AZ & satel.Azimuth.ToString & My.Resources.LL_semicol_space
                strOut &= My.Resources.LL_EL & satel.Elevation.ToString & My.Resources.LL_semicol_space
                strOut &= My.Resources.LL_SNR & satel.Snr.ToString & My.Resources.LL_newline
            Next
            Return If(String.IsNullOrEmpty(strOut), My.Resources.LL_nosatellites, strOut)

        End Get
    End Property
    Public ReadOnly Property TimeString As String
        Get
            ' Uses the UTC time from SpecificData, formatted with a format string held in
            ' resources.
            Return PositioningDevice.SpecificData.UtcTime.ToString(My.Resources.LL_ViewModelTimeString)

        End Get
    End Property

    Public ReadOnly Property MapTile As ImageSource
        Get
            Dim Tile As NmeaParser.Tile

            ' Both coordinates at 0 are treated as having no position, so no image is built.
            If Latitude = 0 And Longitude = 0 Then Return Nothing
            ' The returned Tile supplies zoom Z, column X, row Y, tile size S (256 requested), and
            ' W and H, which are used below as the position's pixel offset inside its own tile.
            Tile = NmeaParser.CoordinatesToTile(Latitude, Longitude, Me.MapZoom, 256)

            ' Chooses which neighbouring tiles join the 2x2 mosaic so that the position lies away
            ' from the mosaic's edge. A position in the left half of its tile (W < S/2) starts the
            ' mosaic one column left, and a position in the top half starts it one row up. Example
            ' with S = 256, W = 100, H = 200: the result is (-1, 0), so the mosaic covers columns
            ' X-1 and X and rows Y and Y+1.
            Dim ArrowDirection As New Windows.Point(If(Tile.W < Tile.S / 2, -1, 0), If(Tile.H < Tile.S / 2, -1, 0))

            ' The target is twice the tile size in each direction, at 96 DPI, in Bgra32, which
            ' uses four bytes per pixel.
            Dim wb As New WriteableBitmap(2 * Tile.S, 2 * Tile.S, 96, 96, PixelFormats.Bgra32, Nothing)

            Dim bytContent(4 * Tile.S * Tile.S * 4) As Byte

            ' intImg Mod 2 gives the mosaic column and intImg \ 2 gives the row, so 0..3 map to
            ' top-left, top-right, bottom-left and bottom-right. Mod and \ bind tighter than +, so
            ' the path below adds them as offsets.
            For intImg As Integer = 0 To 3

                ' Tiles are stored under the maps folder, then a zoom folder from resources, the
                ' zoom level, the column, and finally row.jpg.
                Dim Path As String = IO.Path.Combine(My.Paths.Maps, My.Resources.LL_Zoom, Tile.Z.ToString & "\", (Tile.X + ArrowDirection.X + intImg Mod 2).ToString & "\", (Tile.Y + ArrowDirection.Y + intImg \ 2).ToString & ".jpg")

                ' A single missing file abandons the whole mosaic and returns Nothing instead of a
                ' partial image.
                If Not File.Exists(Path) Then
                    Return Nothing
                End If

                Try
                    Dim Bytes(Tile.S * Tile.S * 4) As Byte

                    Dim BI As New BitmapImage(New Uri(Path, UriKind.Absolute))
                    ' Each tile must be exactly S by S pixels, because it is copied with stride
                    ' S*4 into a fixed S-square quadrant.
                    If BI.PixelWidth <> Tile.S OrElse BI.PixelHeight <> Tile.S Then
                        Return Nothing
                    End If
                    BI.CopyPixels(Bytes, Tile.S * 4, 0)

                    ' Only the quadrant whose net column and row offsets are both 0 holds the
                    ' current position. In that quadrant a 7x7 block around (W, H), clipped to the
                    ' tile, is painted with B=0, G=0, R=255, A=255, which is opaque red in Bgra32.
                    If ArrowDirection.X + intImg Mod 2 = 0 And ArrowDirection.Y + intImg \ 2 = 0 Then
                        For X = Math.Max(Tile.W - 3, 0) To Math.Min(Tile.W + 3, BI.PixelWidth - 1)
                            For Y = Math.Max(Tile.H - 3, 0) To Math.Min(Tile.H + 3, BI.PixelHeight - 1)
                                Bytes(4 * BI.PixelWidth * Y + 4 * X) = 0
                                Bytes(4 * BI.PixelWidth * Y + 4 * X + 1) = 0
                                Bytes(4 * BI.PixelWidth * Y + 4 * X + 2) = 255
                                Bytes(4 * BI.PixelWidth * Y + 4 * X + 3) = 255
                            Next
                        Next
                    End If

                    ' Places the tile at pixel (column*S, row*S) of the mosaic; with S = 256,
                    ' intImg 3 lands at (256, 256).
                    wb.WritePixels(New Windows.Int32Rect((intImg Mod 2) * Tile.S, (intImg \ 2) * Tile.S, Tile.S, Tile.S), Bytes, Tile.S * 4, 0)
                Catch ex As NotSupportedException
                    ' If a tile cannot be decoded, the dialog appears only the first time.
                    ' Answering Yes opens a web page through the shell. That quadrant stays blank,
                    ' and the loop continues with the remaining tiles.
                    If Not _blnMapPathErrorShown Then
                        _blnMapPathErrorShown = True
                        Dim Result As New Wnd_MsgBox(My.Resources.LL_MapsFolderNotFound, MbButtons.Yes_No, My.Application.MainWindow, False)
                        Result.ShowDialog()
                        If Result.Result = MbResult.Yes Then
                            Process.Start("https://maps.example/")
                        End If
                    End If
                End Try

            Next intImg

            Return wb

        End Get
    End Property


    ''' <summary>
    ''' Starts at zoom 3 and changes only through the zoom commands, which clamp it to the range 1
    ''' to 7.
    ''' </summary>
    Private _MapZoom As Integer = 3
    Public ReadOnly Property MapZoom As Integer
        Get
            Return _MapZoom
        End Get
    End Property
#End Region

#Region "Reading As Sensor"
    Public ReadOnly Property Reading1 As String Implements ISensor_ViewModel.Reading1
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Unit1 As String Implements ISensor_ViewModel.Unit1
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Reading2 As String Implements ISensor_ViewModel.Reading2
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Unit2 As String Implements ISensor_ViewModel.Unit2
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Differential As Boolean Implements ISensor_ViewModel.Differential
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ResultingData As String Implements ISensor_ViewModel.ResultingData
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ResultingDataUnit As String Implements ISensor_ViewModel.ResultingDataUnit
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property SetReferenceCommand As ICommand Implements ISensor_ViewModel.SetReferenceCommand
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ReferenceReading As String Implements ISensor_ViewModel.ReferenceReading
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ReferenceReadingTimeStamp As String Implements ISensor_ViewModel.ReferenceReadingTimeStamp
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property DifferentialReading As String Implements ISensor_ViewModel.DifferentialReading
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region

    Public ReadOnly Property ZoomDecreaseCommand As ICommand
        Get
            Return _MapZoomDecreaseCommand
        End Get
    End Property

    Public ReadOnly Property ZoomIncreaseCommand As ICommand
        Get
            Return _MapZoomIncreaseCommand
        End Get
    End Property

#Region "METHODS"

    ''' <summary>
    ''' Event handler. Handles the NewReading event fired by Sensor.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' Inside this method we will usually raise the PropertyChanged event for each property that needs to be updated in the UI
    Private Sub Handle_NewReading(sender As Object, e As EventArgs)
        Dim IsNewTile As Boolean = False
        ' Notify the UI to handle any changes.
        NotifyPropertyChanged(NameOf(Me.Latitude))
        NotifyPropertyChanged(NameOf(Me.Longitude))

        ' Comparisons with NaN are never equal, so the first reading after construction always
        ' counts as a new position and loads the map.
        If _PrevLat <> Latitude Then
            IsNewTile = True
        ElseIf _PrevLon <> Longitude Then
            IsNewTile = True
        End If

        If IsNewTile Then 'Avoid loading 4 jpegs every time the Gps outputs a new reading
            NotifyPropertyChanged(NameOf(Me.MapTile))
            NotifyPropertyChanged(NameOf(Me.ResultingData))
        End If

        ' Stored only after the comparison, so the next reading is compared against this one.
        _PrevLat = Latitude
        _PrevLon = Longitude

        ' These text properties are cheap to rebuild, so they are announced on every reading
        ' whether or not the position changed.
        NotifyPropertyChanged(NameOf(Me.Movement))
        NotifyPropertyChanged(NameOf(Me.Position))
        NotifyPropertyChanged(NameOf(Me.Precision))
        NotifyPropertyChanged(NameOf(Me.TimeString))
        NotifyPropertyChanged(NameOf(Me.PrintableSatellites))

    End Sub

    ''' <summary>
    ''' Starting at NaN rather than 0 makes the first reading differ even when the device reports 0.
    ''' </summary>
    Private _PrevLat As Double = Double.NaN
    Private _PrevLon As Double = Double.NaN

    ''' <summary>
    ''' Event handler. Handles the NewStatus event fired by Sensor.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Handle_NewStatus(sender As Object, e As EventArgs)
        ' Only the status values are announced here; the position text refreshes on the next
        ' reading.
        NotifyPropertyChanged(NameOf(Me.Status))
        NotifyPropertyChanged(NameOf(Me.IsActive))
    End Sub

    Private Sub DoMapZoomDecrease()
        ' The minimum is 1. MapTile is re-announced even when the clamp leaves the zoom unchanged,
        ' so a press at 1 still rebuilds the same mosaic.
        _MapZoom -= 1
        If _MapZoom < 1 Then _MapZoom = 1
        NotifyPropertyChanged(NameOf(Me.MapTile))
    End Sub

    Private Sub DoMapZoomIncrease()
        _MapZoom += 1
        ' The maximum is 7, matching the clamp in DoMapZoomDecrease.
        If _MapZoom > 7 Then _MapZoom = 7
        NotifyPropertyChanged(NameOf(Me.MapTile))
    End Sub

    ''' <summary>
    ''' 'Unsubscribes from events
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Disconnect()

        If PositioningDevice IsNot Nothing Then
            ' These use the same AddressOf targets as the constructor, so the delegates match and
            ' are actually removed.
            RemoveHandler PositioningDevice.NewReading, AddressOf Handle_NewReading
            RemoveHandler PositioningDevice.NewStatus, AddressOf Handle_NewStatus
        End If

    End Sub

#End Region



End Class
