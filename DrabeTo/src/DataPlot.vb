' Keeps a named chart setup that binds sensor channels to plotted series, and saves it to and
' restores it from XML. Each DataObject pairs one sensor with a channel number. While its Log is
' on, it handles the sensor's NewReading event, converts the reading by sensor type and channel,
' appends it to Data under a lock and adds the point to its Series. ReDrawSeries rebuilds a series
' from the stored Data with the same conversions. Loading reconnects each saved object to a live
' sensor by address, type name and channel, and StopsAndResets detaches every object before
' clearing the list.
Imports DataStorageLibrary
Imports DecoLibrary
Imports SensorsLibrary
Imports PlotLibrary
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Xml

''' <summary>
''' The zoom type and the axis limits are settings that raise change notifications and are written
''' to XML; nothing in this class applies them to a chart.
''' </summary>
Public Class DataPlot
    Inherits ObservableObject
    Implements ISavableXml


    Public Property ID As String Implements ISavableXml.ID
        Get
            Return pID
        End Get
        Set(value As String)
            pID = value
            NotifyPropertyChanged("ID")
        End Set
    End Property
    Private pID As String

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            pName = value
            NotifyPropertyChanged("Name")
            ' RefName is read straight from Name, so listeners bound to RefName are told it
            ' changed too.
            NotifyPropertyChanged("RefName")
        End Set
    End Property
    Private pName As String = LanguagePack.NewItem()
    Public ReadOnly Property RefName As String Implements ISavableXml.RefName
        Get
            Return Name
        End Get
    End Property
    ''' <summary>
    ''' The plot has no descriptions or time stamp: these return Nothing, which for the Date
    ''' property is the default Date value, and CreateXmlNode writes them as they are.
    ''' </summary>
    Public ReadOnly Property RefText1 As String Implements ISavableXml.RefText1
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property RefText2 As String Implements ISavableXml.RefText2
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property RefTimeStamp As Date Implements ISavableXml.RefTimeStamp
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The reference is fixed, but the contents change: LoadFromXmlNode adds objects and
    ''' StopsAndResets empties the list.
    ''' </summary>
    Public ReadOnly Property Objects As List(Of DataObject)
        Get
            Return pObjects
        End Get
    End Property
    Private ReadOnly pObjects As New List(Of DataObject)

    ''' <summary>
    ''' Value is the reading as stored, before any unit conversion. Ref is nonzero only for Keller
    ''' channel 1, where it is subtracted when plotting. Time is the local clock time at which the
    ''' reading was handled.
    ''' </summary>
    Public Structure DataPoint
        Public Property Value As Double
        Public Property Time As DateTime
        Public Property Ref As Double
    End Structure

    Public Class DataObject

        ''' <summary>
        ''' Sensor and Channel are fixed by the constructor. Channel counts from 1, and
        ''' LoadFromXmlNode indexes its slot arrays with Channel - 1.
        ''' </summary>
        Public ReadOnly Property Sensor As ISensor
        Public ReadOnly Property Channel As Byte
        Private mLog As Boolean = False
        ''' <summary>
        ''' Switching Log is what starts and stops data collection; constructing a DataObject alone
        ''' subscribes to nothing.
        ''' </summary>
        Public Property Log() As Boolean
            Get
                Return mLog
            End Get
            Set(ByVal value As Boolean)
                mLog = value
                If mLog Then
                    ' Removing the handler first means a second True assignment does not subscribe
                    ' it twice, which would store and plot every reading twice.
                    RemoveHandler Sensor.NewReading, AddressOf OnNewReading
                    AddHandler Sensor.NewReading, AddressOf OnNewReading
                    ' The redraw brings back points already in Data, because switching logging off
                    ' clears only the series.
                    ReDrawSeries()
                Else
                    ' Switching off stops new readings and empties the chart, but Data keeps its
                    ' points for a later redraw.
                    RemoveHandler Sensor.NewReading, AddressOf OnNewReading
                    Series.Clear()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gains one point for each reading while logging is on and is not trimmed here.
        ''' OnNewReading adds to it under SyncLock on this list, and ReDrawSeries copies it under
        ''' the same lock.
        ''' </summary>
        Public ReadOnly Property Data As New List(Of DataPoint)

        Public ReadOnly Property Series As New AxSeries(True, LanguagePack.NewValue(), 4, SeriesChartType.FastLine, ChartDashStyle.Solid, Nothing)
        Public Property Color As Color = Color.Purple
        ''' <summary>
        ''' When False, readings are still stored in Data but are not added to the series, and a
        ''' redraw leaves the series empty.
        ''' </summary>
        Public Property Display As Boolean = True

        ''' <summary>
        ''' Clears the series and converts every stored point again using the current unit settings,
        ''' so a change of depth or temperature unit shows only after this runs. The conversions
        ''' must match those in OnNewReading, or live points and redrawn points would differ.
        ''' </summary>
        Public Sub ReDrawSeries()

            Series.Clear()
            ' The colour is applied on every redraw, so setting Color alone does not recolour a
            ' series until this runs or DefaultColor is set directly.
            Series.DefaultColor = Color

            If Display Then

                Dim newPoints As New List(Of AxPoint)

                ' Readings are added on the sensor's thread, so the loop runs over a copy taken under
                ' the same lock.
                Dim points As DataPoint()
                SyncLock Data
                    points = Data.ToArray
                End SyncLock
                For Each point As DataPoint In points
                    Dim plotValue As Double
                    ' Keller points are converted as in OnNewReading, using the stored Ref for
                    ' depth.
                    If Sensor.Type = SensorTypes.Keller Then
                        Select Case Channel
                            Case 1
                                'Depth
                                plotValue = (point.Value - point.Ref) * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                            Case 2
                                'Temperature
                                plotValue = ConversionUtilities.CelsiusToOther(point.Value, DecoModule.Deco.TemperatureUnit)
                            ' Keller channels other than 1 and 2 are drawn at 0.
                            Case Else
                                plotValue = 0
                        End Select
                    ElseIf Sensor.Type = SensorTypes.Lorrotro Or Sensor.Type = SensorTypes.SatSystems Then
                        Dim ANLX As IGasAnalyzer = Sensor
                        Dim unit As String = LanguagePack.NewValue()
                        ' The unit string of the matching analyzer channel chooses the conversion.
                        ' A channel outside 1 to 4 keeps the initial unit value.
                        Select Case Channel
                            Case 1
                                unit = ANLX.Unit1
                            Case 2
                                unit = ANLX.Unit2
                            Case 3
                                unit = ANLX.Unit3
                            Case 4
                                unit = ANLX.Unit4
                        End Select
                        If unit = LanguagePack.TemperatureUnitDegreeCelsius Then
                            plotValue = ConversionUtilities.CelsiusToOther(point.Value, DecoModule.Deco.TemperatureUnit)
                        ElseIf unit = LanguagePack.PressureUnitBar Then
                            ' A pressure in bar is multiplied by the depth factor for the default
                            ' depth unit.
                            plotValue = point.Value * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                        ElseIf unit = LanguagePack.PressureUnitKiloPascal Then
                            ' Kilopascal is turned into bar first: 250 kPa becomes 2.5 bar before
                            ' the depth factor is applied.
                            plotValue = (point.Value / 100.0) * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                        ElseIf unit = LanguagePack.PressureUnitMilliBar Then
                            ' Millibar is turned into bar first: 1500 mbar becomes 1.5 bar.
                            plotValue = (point.Value / 1000.0) * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                        Else
                            plotValue = point.Value
                        End If
                    ElseIf Sensor.Type = SensorTypes.Cygnus Then
                        ' Cygnus and Modbus values are stored ready to plot, so they are drawn
                        ' unchanged.
                        plotValue = point.Value
                    ElseIf Sensor.Type = SensorTypes.Modbus Then
                        plotValue = point.Value
                    Else
                        ' Any other sensor type is drawn at 0.
                        plotValue = 0
                    End If
                    ' The X value is the OLE Automation date, a Double of days, so the time axis
                    ' is in days.
                    Dim plotValueTime As Double = point.Time.ToOADate
                    Dim axPoint As New AxPoint(plotValueTime, plotValue, Nothing)
                    newPoints.Add(axPoint)
                Next

                ' All points are added in one call after the loop rather than one by one.
                Series.AddPoints(newPoints)

            End If

        End Sub

        Public Sub New(ByVal sensor As ISensor, ByVal channel As Byte)
            Me.Sensor = sensor
            Me.Channel = channel
        End Sub

        ''' <summary>
        ''' Takes the latest value from the sensor object itself, not from the event arguments, and
        ''' ignores events whose sender is not this object's sensor.
        ''' </summary>
        Private Sub OnNewReading(ByVal sender As Object, ByVal e As EventArgs)
            If Sensor Is sender Then

                If Sensor.Type = SensorTypes.Keller Then
                    Dim plotValue As Double
                    Dim deckuRef As IDepthmeter = Sensor
                    Dim point As New DataPoint
                    Select Case Channel
                        ' Pressure and surface reference are both negated, so depth plots
                        ' downward. Example: a pressure of 2.0 and a surface reference of 1.0 are
                        ' stored as -2.0 and -1.0, and -1.0 times the depth factor is plotted.
                        Case 1
                            'Depth
                            point.Value = -deckuRef.Pressure
                            point.Ref = -deckuRef.SurfaceReference
                            plotValue = (point.Value - point.Ref) * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                        Case 2
                            'Temperature
                            point.Value = deckuRef.Temperature
                            point.Ref = 0
                            plotValue = ConversionUtilities.CelsiusToOther(point.Value, DecoModule.Deco.TemperatureUnit)

                    End Select
                    ' Each point is time-stamped when the event is handled, not when the sensor
                    ' took the reading.
                    point.Time = Now
                    ' The add is locked because ReDrawSeries copies Data under the same lock from
                    ' another caller.
                    SyncLock Data
                        Data.Add(point)
                    End SyncLock
                    Dim plotValueTime As Double = point.Time.ToOADate
                    Dim axPoint As New AxPoint(plotValueTime, plotValue, Nothing)
                    If Display Then
                        ' When DDM3.Invoke is set, the series update is passed to it as a
                        ' delegate; otherwise the point is added on the current thread.
                        If DDM3.Invoke IsNot Nothing Then
                            DDM3.Invoke(Sub() Series.AddPoint(axPoint))
                        Else
                            Series.AddPoint(axPoint)
                        End If
                    End If

                ElseIf Sensor.Type = SensorTypes.Lorrotro Or Sensor.Type = SensorTypes.SatSystems Then
                    Dim plotValue As Double
                    Dim ANLXref As IGasAnalyzer = Sensor
                    Dim point As New DataPlot.DataPoint
                    Dim unit As String = LanguagePack.NewValue()
                    ' Value and unit come from the same channel. For a channel outside 1 to 4 the
                    ' value stays 0.
                    Select Case Channel
                        Case 1
                            point.Value = ANLXref.Value1
                            unit = ANLXref.Unit1
                        Case 2
                            point.Value = ANLXref.Value2
                            unit = ANLXref.Unit2
                        Case 3
                            point.Value = ANLXref.Value3
                            unit = ANLXref.Unit3
                        Case 4
                            point.Value = ANLXref.Value4
                            unit = ANLXref.Unit4
                    End Select
                    ' This is the same conversion chain as in ReDrawSeries; a change here needs
                    ' the matching change there.
                    If unit = LanguagePack.TemperatureUnitDegreeCelsius Then
                        plotValue = ConversionUtilities.CelsiusToOther(point.Value, DecoModule.Deco.TemperatureUnit)
                    ElseIf unit = LanguagePack.PressureUnitBar Then
                        plotValue = point.Value * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                    ElseIf unit = LanguagePack.PressureUnitKiloPascal Then
                        plotValue = (point.Value / 100.0) * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                    ElseIf unit = LanguagePack.PressureUnitMilliBar Then
                        plotValue = (point.Value / 1000.0) * DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
                    Else
                        plotValue = point.Value
                    End If
                    point.Ref = 0
                    point.Time = Now
                    SyncLock Data
                        Data.Add(point)
                    End SyncLock
                    Dim plotValueTime As Double = point.Time.ToOADate
                    Dim axPoint As New AxPoint(plotValueTime, plotValue, Nothing)
                    If Display Then
                        If DDM3.Invoke IsNot Nothing Then
                            DDM3.Invoke(Sub() Series.AddPoint(axPoint))
                        Else
                            Series.AddPoint(axPoint)
                        End If
                    End If

                ElseIf Sensor.Type = SensorTypes.Cygnus Then
                    Dim plotValue As Double
                    Dim CYGref As IThicknessGauge = Sensor
                    Dim point As New DataPlot.DataPoint
                    Select Case Channel
                        Case 1
                            point.Value = CYGref.Value
                        Case 2
                            ' Channel 2 stores 1 when the gauge value is NaN and 5 otherwise, so
                            ' it draws as a two-level trace.
                            point.Value = If(Double.IsNaN(CYGref.Value), 1, 5)
                        Case 3
                            ' Channel 3 stores the velocity. Channels outside 1 to 3 store 0.
                            point.Value = CYGref.Velocity
                    End Select
                    plotValue = point.Value
                    point.Ref = 0
                    point.Time = Now
                    SyncLock Data
                        Data.Add(point)
                    End SyncLock
                    Dim plotValueTime As Double = point.Time.ToOADate
                    Dim axPoint As New AxPoint(plotValueTime, plotValue, Nothing)
                    If Display Then
                        If DDM3.Invoke IsNot Nothing Then
                            DDM3.Invoke(Sub() Series.AddPoint(axPoint))
                        Else
                            Series.AddPoint(axPoint)
                        End If
                    End If

                ElseIf Sensor.Type = SensorTypes.Modbus Then
                    Dim plotValue As Double
                    Dim point As New DataPlot.DataPoint
                    ' ch counts only parameters that pass IsModbusChannel, starting at 1, to find
                    ' the one that matches Channel.
                    Dim ch As Integer = 1
                    Dim ref As IModbus = Sensor
                    ' Channels are numbered only across parameters that are read and are not
                    ' ASCII strings. For example, with parameters [write only, number,
                    ' ASCII, number], channel 1 is the second parameter and channel 2 is the
                    ' fourth.
                    For Each prm As Modbus.Parameter In ref?.Parameters
                        If Not IsModbusChannel(prm) Then Continue For
                        If ch = Channel Then
                            ' Readings is parallel to Parameters.
                            Dim v = ref.Readings(ref.Parameters.IndexOf(prm)).Value
                            ' When the text does not parse, TryParse sets the value to 0. When no
                            ' parameter matches Channel, the point also keeps 0.
                            Double.TryParse(v, point.Value)
                            plotValue = point.Value
                            Exit For
                        End If
                        ch += 1
                    Next
                    ' A point is stored and plotted even when no channel matched, so it shows as a
                    ' 0 at that time.
                    point.Ref = 0
                    point.Time = Now
                    SyncLock Data
                        Data.Add(point)
                    End SyncLock
                    Dim plotValueTime As Double = point.Time.ToOADate
                    Dim axPoint As New AxPoint(plotValueTime, plotValue, Nothing)
                    If Display Then
                        If DDM3.Invoke IsNot Nothing Then
                            DDM3.Invoke(Sub() Series.AddPoint(axPoint))
                        Else
                            Series.AddPoint(axPoint)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only the event handler is detached; Data and the series are left as they are.
        ''' </summary>
        Public Sub Dispose()
            RemoveHandler Sensor.NewReading, AddressOf OnNewReading
        End Sub

    End Class

    ''' <summary>
    ''' A Modbus parameter is a chart channel when it is polled (Read) and holds a number.
    ''' </summary>
    Friend Shared Function IsModbusChannel(p As Modbus.Parameter) As Boolean
        ' Attrib is tested as bit flags: a parameter marked Read and Write passes, a Write-only
        ' one fails, and any ASCII-string parameter fails whatever its flags.
        Return (p.Attrib And Modbus.Attribute.Read) <> 0 AndAlso p.Repres <> Modbus.Representation.StringASCII
    End Function

    ''' <summary>
    ''' Saved as its Integer value, which LoadFromXmlNode parses back.
    ''' </summary>
    Public Property ZoomType As ZoomTypes
        Get
            Return pZoomType
        End Get
        Set(ByVal value As ZoomTypes)
            pZoomType = value
            NotifyPropertyChanged("ZoomType")
        End Set
    End Property
    Private pZoomType As ZoomTypes
    Public Property TimeAxisMinValue() As Double
        Get
            Return pTimeAxisMinValue
        End Get
        Set(ByVal value As Double)
            pTimeAxisMinValue = value
            NotifyPropertyChanged("TimeAxisMinValue")
        End Set
    End Property
    ''' <summary>
    ''' The time-axis defaults of 0 and 25 apply only to a new plot; a loaded plot with a missing
    ''' value gets NaN instead.
    ''' </summary>
    Private pTimeAxisMinValue As Double = 0
    Public Property TimeAxisMaxValue() As Double
        Get
            Return pTimeAxisMaxValue
        End Get
        Set(ByVal value As Double)
            pTimeAxisMaxValue = value
            NotifyPropertyChanged("TimeAxisMaxValue")
        End Set
    End Property
    Private pTimeAxisMaxValue As Double = 25
    Public Property TimeAxisMinAuto() As Boolean
        Get
            Return pTimeAxisMinAuto
        End Get
        Set(ByVal value As Boolean)
            pTimeAxisMinAuto = value
            NotifyPropertyChanged("TimeAxisMinAuto")
        End Set
    End Property
    Private pTimeAxisMinAuto As Boolean = False
    Public Property TimeAxisMaxAuto() As Boolean
        Get
            Return pTimeAxisMaxAuto
        End Get
        Set(ByVal value As Boolean)
            pTimeAxisMaxAuto = value
            NotifyPropertyChanged("TimeAxisMaxAuto")
        End Set
    End Property
    Private pTimeAxisMaxAuto As Boolean = False
    Public Property VerticalMinValue() As Double
        Get
            Return pVerticalMinValue
        End Get
        Set(ByVal value As Double)
            pVerticalMinValue = value
            NotifyPropertyChanged("VerticalMinValue")
        End Set
    End Property
    ''' <summary>
    ''' The vertical defaults of -25 and 25 likewise apply only to a new plot, not to missing values
    ''' in XML.
    ''' </summary>
    Private pVerticalMinValue As Double = -25
    Public Property VerticalMaxValue() As Double
        Get
            Return pVerticalMaxValue
        End Get
        Set(ByVal value As Double)
            pVerticalMaxValue = value
            NotifyPropertyChanged("VerticalMaxValue")
        End Set
    End Property
    Private pVerticalMaxValue As Double = 25
    Public Property VerticalMinAuto() As Boolean
        Get
            Return pVerticalMinAuto
        End Get
        Set(ByVal value As Boolean)
            pVerticalMinAuto = value
            NotifyPropertyChanged("VerticalMinAuto")
        End Set
    End Property
    Private pVerticalMinAuto As Boolean = False
    Public Property VerticalMaxAuto() As Boolean
        Get
            Return pVerticalMaxAuto
        End Get
        Set(ByVal value As Boolean)
            pVerticalMaxAuto = value
            NotifyPropertyChanged("VerticalMaxAuto")
        End Set
    End Property
    Private pVerticalMaxAuto As Boolean = False

    ''' <summary>
    ''' Creates an empty plot with default name and axis settings and no objects.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The result of loading can be checked through XmlLoadingFailed.
    ''' </summary>
    Public Sub New(ByVal node As XmlNode)
        LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' Each object's handler is detached before the list is cleared. Without this, sensors would
    ''' keep calling OnNewReading on discarded objects, and those objects would keep filling their
    ''' Data.
    ''' </summary>
    Friend Sub StopsAndResets()
        Dim i As DataObject
        For Each i In Objects
            i.Dispose()
        Next
        Objects.Clear()
    End Sub

    ''' <summary>
    ''' True only when LoadFromXmlNode received Nothing; missing child elements fall back to
    ''' defaults and do not set it.
    ''' </summary>
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return pXmlLoadingFailed
        End Get
    End Property
    Private pXmlLoadingFailed As Boolean

    ''' <summary>
    ''' Writes the plot settings, then one OBJECT element per data object. Stored readings are not
    ''' saved, only the configuration needed to reconnect each channel.
    ''' </summary>
    Public Function CreateXmlNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        Dim elNd As XmlElement = xmlDoc.CreateElement(nodename)
        XmlUtilities.AppendChild(xmlDoc, elNd, ID, "ID")
        XmlUtilities.AppendChild(xmlDoc, elNd, RefName, "NAME")
        XmlUtilities.AppendChild(xmlDoc, elNd, RefText1, "DESCRIPTION1")
        XmlUtilities.AppendChild(xmlDoc, elNd, RefText2, "DESCRIPTION2")
        XmlUtilities.AppendChild(xmlDoc, elNd, RefTimeStamp, "TIMESTAMP")
        ' Saving the enum as a number relies on Enum.Parse in LoadFromXmlNode also accepting
        ' numeric text.
        XmlUtilities.AppendChild(xmlDoc, elNd, CInt(ZoomType), "ZOOMTYPE")
        XmlUtilities.AppendChild(xmlDoc, elNd, TimeAxisMinValue, "TIMEMIN")
        XmlUtilities.AppendChild(xmlDoc, elNd, TimeAxisMaxValue, "TIMEMAX")
        XmlUtilities.AppendChild(xmlDoc, elNd, TimeAxisMinAuto, "TIMEMINAUTO")
        XmlUtilities.AppendChild(xmlDoc, elNd, TimeAxisMaxAuto, "TIMEMAXAUTO")
        XmlUtilities.AppendChild(xmlDoc, elNd, VerticalMinValue, "VERTMIN")
        XmlUtilities.AppendChild(xmlDoc, elNd, VerticalMaxValue, "VERTMAX")
        XmlUtilities.AppendChild(xmlDoc, elNd, VerticalMinAuto, "VERTMINAUTO")
        XmlUtilities.AppendChild(xmlDoc, elNd, VerticalMaxAuto, "VERTMAXAUTO")

        Dim elStations As XmlElement = xmlDoc.CreateElement("OBJECTS")
        For Each station As DataPlot.DataObject In Objects
            Dim elStation As XmlElement = xmlDoc.CreateElement("OBJECT")
            ' Type name, address and channel are the keys LoadFromXmlNode uses to find the live
            ' sensor again.
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Sensor.Type.ToString, "SENSORTYPE")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Sensor.Address, "DECUADDRESS")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Channel, "COMPARTMENT")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Log, "LOG")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Display, "DISPLAY")
            ' The colour is saved as four separate byte components and rebuilt with Color.FromArgb
            ' on load.
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Color.A, "COLORA")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Color.R, "COLORR")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Color.G, "COLORG")
            XmlUtilities.AppendChild(xmlDoc, elStation, station.Color.B, "COLORB")
            elStations.AppendChild(elStation)
        Next
        elNd.AppendChild(elStations)

        Return elNd
    End Function

    ''' <summary>
    ''' Reads the settings, then for each saved OBJECT searches the depthmeter, gas analyzer, Modbus
    ''' and thickness gauge sensor lists for a sensor with the same address, type name and channel.
    ''' A saved object with no such sensor is dropped without an error.
    ''' </summary>
    Private Sub LoadFromXmlNode(ByVal nodeS As XmlNode) Implements IXmlObject.LoadFromXmlNode
        pXmlLoadingFailed = False
        If nodeS Is Nothing Then
            pXmlLoadingFailed = True
            Exit Sub
        End If

        ' ID and Name are set through their fields, so unlike the axis settings below they raise
        ' no change notification.
        pID = XmlUtilities.LoadElement_String(nodeS, "ID", Nothing)
        pName = XmlUtilities.LoadElement_String(nodeS, {"NAME", "NAME"}, Nothing)

        Dim elNd As XmlNode
        elNd = nodeS.SelectSingleNode("ZOOMTYPE")
        If elNd IsNot Nothing Then
            ' Accepts either the enum name or the numeric text that CreateXmlNode writes. A
            ' missing element falls back to DefaultZoom.
            ZoomType = [Enum].Parse(GetType(ZoomTypes), elNd.InnerText)
        Else
            ZoomType = ZoomTypes.DefaultZoom
        End If
        ' Missing axis limits become NaN, not the constructor defaults.
        TimeAxisMinValue = XmlUtilities.LoadElement_Double(nodeS, {"TIMEMIN", "TIMEMIN"}, Double.NaN)
        TimeAxisMaxValue = XmlUtilities.LoadElement_Double(nodeS, {"TIMEMAX", "TIMEMAX"}, Double.NaN)
        TimeAxisMinAuto = XmlUtilities.LoadElement_Boolean(nodeS, {"TIMEMINAUTO", "TIMEMINAUTO"}, False)
        TimeAxisMaxAuto = XmlUtilities.LoadElement_Boolean(nodeS, {"TIMEMAXAUTO", "TIMEMAXAUTO"}, False)
        VerticalMinValue = XmlUtilities.LoadElement_Double(nodeS, {"VERTMIN", "VERTMIN"}, Double.NaN)
        VerticalMaxValue = XmlUtilities.LoadElement_Double(nodeS, {"VERTMAX", "VERTMAX"}, Double.NaN)
        VerticalMinAuto = XmlUtilities.LoadElement_Boolean(nodeS, {"VERTMINAUTO", "VERTMINAUTO"}, False)
        VerticalMaxAuto = XmlUtilities.LoadElement_Boolean(nodeS, {"VERTMAXAUTO", "VERTMAXAUTO"}, False)

        elNd = nodeS.SelectSingleNode("OBJECTS")
        If elNd IsNot Nothing Then
            Dim elNdL As XmlNodeList = elNd.SelectNodes("OBJECT")
            If elNdL IsNot Nothing Then
                Dim elStation As XmlNode
                For Each elStation In elNdL
                    Dim sensor As String = XmlUtilities.LoadElement_String(elStation, "SENSORTYPE", Nothing)
                    Dim decuaddress As Integer = XmlUtilities.LoadElement_Integer(elStation, "DECUADDRESS", 0)
                    ' A missing COMPARTMENT gives 0, which no channel loop below reaches, since
                    ' each loop starts at 1; such an element creates no object.
                    Dim compartment As Byte = XmlUtilities.LoadElement_Byte(elStation, "COMPARTMENT", 0)
                    Dim log As Boolean = XmlUtilities.LoadElement_Boolean(elStation, "LOG", False)
                    Dim display As Boolean = XmlUtilities.LoadElement_Boolean(elStation, "DISPLAY", False)
                    ' These colour defaults are used only for components missing from the element.
                    Dim colorA As Integer = XmlUtilities.LoadElement_Integer(elStation, "COLORA", 255)
                    Dim colorR As Integer = XmlUtilities.LoadElement_Integer(elStation, "COLORR", 29)
                    Dim colorG As Integer = XmlUtilities.LoadElement_Integer(elStation, "COLORG", 16)
                    Dim colorB As Integer = XmlUtilities.LoadElement_Integer(elStation, "COLORB", 1)

                    For Each sen As IDepthmeter In SM_Depthmeters
                        ' Two slots hold any objects already made for this sensor's channels 1 and
                        ' 2.
                        Dim Chs(1) As DataObject
                        For Each station As DataPlot.DataObject In Objects
                            If station.Sensor Is sen Then
                                ' Filling the slots from existing objects means a duplicate OBJECT
                                ' element for the same sensor and channel creates nothing.
                                Chs(station.Channel - 1) = station
                            End If
                        Next
                        For i = 1 To 2
                            If Chs(i - 1) Is Nothing Then
                                ' All three keys must match; the type is compared as its name
                                ' string, as CreateXmlNode writes it.
                                If sen.Address = decuaddress And sen.Type.ToString = sensor And compartment = i Then
                                    Dim dao As New DataObject(sen, i)
                                    ' Setting Log True subscribes the handler at once and redraws,
                                    ' while Display and Color still hold their defaults. The
                                    ' series colour is therefore set again below after Color is
                                    ' assigned.
                                    dao.Log = log
                                    dao.Display = display
                                    dao.Color = Color.FromArgb(colorA, colorR, colorG, colorB)
                                    dao.Series.DefaultColor = dao.Color
                                    Objects.Add(dao)
                                End If
                            End If
                        Next
                    Next

                    ' Gas analyzers have four channels, so four slots.
                    For Each sen As IGasAnalyzer In SM_GasAnalyzers
                        Dim Chs(3) As DataObject
                        For Each station As DataPlot.DataObject In Objects
                            If station.Sensor Is sen Then
                                Chs(station.Channel - 1) = station
                            End If
                        Next
                        For i = 1 To 4
                            If Chs(i - 1) Is Nothing Then
                                If sen.Address = decuaddress And sen.Type.ToString = sensor And compartment = i Then
                                    Dim dao As New DataObject(sen, i)
                                    dao.Log = log
                                    dao.Display = display
                                    dao.Color = Color.FromArgb(colorA, colorR, colorG, colorB)
                                    dao.Series.DefaultColor = dao.Color
                                    Objects.Add(dao)
                                End If
                            End If
                        Next
                    Next

                    For Each sen As IModbus In SM_Modbus
                        ' This counts the channels of the sensor. When the count is 0, Chs(-1)
                        ' is an empty array and the loop below does not run.
                        Dim cc = sen.Parameters.Where(Function(x) IsModbusChannel(x)).Count
                        ' The slot count follows the sensor's current number of channel
                        ' parameters, counted the same way as in OnNewReading.
                        Dim Chs(cc - 1) As DataObject
                        For Each station As DataPlot.DataObject In Objects
                            If station.Sensor Is sen Then
                                Chs(station.Channel - 1) = station
                            End If
                        Next
                        For i = 1 To cc
                            If Chs(i - 1) Is Nothing Then
                                If sen.Address = decuaddress And sen.Type.ToString = sensor And compartment = i Then
                                    Dim dao As New DataObject(sen, i)
                                    dao.Log = log
                                    dao.Display = display
                                    dao.Color = Color.FromArgb(colorA, colorR, colorG, colorB)
                                    dao.Series.DefaultColor = dao.Color
                                    Objects.Add(dao)
                                End If
                            End If
                        Next
                    Next

                    ' Thickness gauges have three channels, so three slots.
                    For Each sen As IThicknessGauge In SM_ThicknessGauges
                        Dim Chs(2) As DataObject
                        For Each station As DataPlot.DataObject In Objects
                            If station.Sensor Is sen Then
                                Chs(station.Channel - 1) = station
                            End If
                        Next
                        For i = 1 To 3
                            If Chs(i - 1) Is Nothing Then
                                If sen.Address = decuaddress And sen.Type.ToString = sensor And compartment = i Then
                                    Dim dao As New DataObject(sen, i)
                                    dao.Log = log
                                    dao.Display = display
                                    dao.Color = Color.FromArgb(colorA, colorR, colorG, colorB)
                                    dao.Series.DefaultColor = dao.Color
                                    Objects.Add(dao)
                                End If
                            End If
                        Next
                    Next
                Next
            End If
        End If

    End Sub

End Class
