' Live depthmeter readings for one dive are collected, saved and turned into displayed values
' here. Each Add call stores a reading in memory and appends it as a text line to the dive data
' file. It then converts the pressure difference into depth, speed, temperature, equivalent air
' depth and oxygen partial pressure, raises change notifications and extends the ActiveSeries
' trace. When an instance is built from XML, only the trace colour comes from the node; the
' readings are reread from the data file and redrawn by PlotList. CheckTimeout resets the
' displayed values to NaN once readings stop or the dive is completed.
Imports System.Xml
Imports DataStorageLibrary

''' <summary>
''' Five independent on/off flags with no logic of their own; nothing in this file reads them.
''' </summary>
Public Class DiveLog_Decorations
    Public Property TitleLineDecorations As Boolean
    Public Property ProjectLineDecorations As Boolean
    Public Property ClientLineDecorations As Boolean
    Public Property TeamLineDecorations As Boolean
    Public Property CommentLineDecorations As Boolean
End Class

Public Class LiveMeasurements
    Inherits ObservableObject
    Implements DataStorageLibrary.IXmlObject

#Region "PrivateFields"
    ''' <summary>
    ''' Supplies the data file paths, the outline state, the depth unit and the oxygen level used by
    ''' every conversion and plot in this class; it is fixed at construction.
    ''' </summary>
    Private ReadOnly _dive As AxDive
    ''' <summary>
    ''' Readings in arrival order (Add) or file order (LoadMeasurements); CheckTimeout treats the
    ''' last entry as the newest one.
    ''' </summary>
    Private ReadOnly _list As New List(Of DmReadingData)

    Public ReadOnly Property DifferencialPressure As Double
        Get
            Return _diffP
        End Get
    End Property
    ''' <summary>
    ''' NaN means "no current reading"; Clear and CheckTimeout put every live value back to NaN.
    ''' </summary>
    Private _diffP As Double = Double.NaN

    Public ReadOnly Property Depth As Double
        Get
            Return _depth
        End Get
    End Property
    Private _depth As Double = Double.NaN

    Public ReadOnly Property Speed As Double
        Get
            Return _speed
        End Get
    End Property
    Private _speed As Double = Double.NaN

    Public ReadOnly Property Temperature As Double
        Get
            Return _temp
        End Get
    End Property
    Private _temp As Double = Double.NaN

    Public ReadOnly Property CurrentEAD As Double
        Get
            Return _ead
        End Get
    End Property
    Private _ead As Double = Double.NaN

    Public ReadOnly Property CurrentPPO2 As Double
        Get
            Return _ppo2
        End Get
    End Property
    Private _ppo2 As Double = Double.NaN

    Public ReadOnly Property ActiveSeries As PlotLibrary.AxSeries
        Get
            Return _active
        End Get
    End Property
    Private ReadOnly _active As New PlotLibrary.AxSeries(True, EchoMessages.PRELIVEMEAS, 4, Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine)
    Public ReadOnly Property Color As Color
        Get
            Return _color
        End Get
    End Property
    ''' <summary>
    ''' Only the starting value; LoadFromXmlNode replaces it, using 255, 29, 16, 1 for any missing
    ''' component.
    ''' </summary>
    Private _color As Color = Color.Purple
#End Region

#Region "Methods"

    Sub New(ByVal d As AxDive)
        MyBase.New()
        _dive = d
    End Sub

    ''' <summary>
    ''' Order matters: the colour must be loaded before PlotList applies it to the series, and
    ''' LoadMeasurements must fill _list before PlotList reads it.
    ''' </summary>
    Sub New(d As AxDive, ByVal node As Xml.XmlNode)
        MyBase.New()
        _dive = d
        Me.LoadFromXmlNode(node)
        LoadMeasurements()
        PlotList()
    End Sub

    ''' <summary>
    ''' Copies only the colour; the readings are reread from the data file of d, not taken from this
    ''' instance's list.
    ''' </summary>
    Friend Overloads Function Clone(ByVal d As AxDive) As LiveMeasurements
        Dim result As New LiveMeasurements(d)
        result._color = Color.FromArgb(Color.A, Color.R, Color.G, Color.B)
        result.LoadMeasurements()
        result.PlotList()
        Return result
    End Function

    ''' <summary>
    ''' The value passed as surfacePress_bar becomes the reading's pressure, while the sensor's own
    ''' SurfaceReference becomes its reference.
    ''' </summary>
    Friend Overloads Sub Add(dm As SensorsLibrary.IDepthmeter, surfacePress_bar As Double)
        Me.Add(surfacePress_bar, dm.PressureVariation, dm.SurfaceReference, dm.Temperature)
    End Sub

    ''' <summary>
    ''' Example: pressure 2.0 bar with reference 1.0 bar gives diffp 1.0 bar, which
    ''' ProcessMeasurements turns into Depth; the plotted point is -Depth, so descent is drawn
    ''' downward.
    ''' </summary>
    Friend Overloads Sub Add(pressure_bar As Double, pressureVariation As Double, surfaceRef_bar As Double, temp_celsius As Double)
        Dim dm As New DmReadingData
        dm.Pressure = pressure_bar
        dm.Temperature = temp_celsius
        dm.Time = Now
        dm.SurfaceReference = surfaceRef_bar
        _list.Add(dm)

        Dim str As New Text.StringBuilder
        Dim timestr As String = dm.Time.ToString(EchoMessages.TIMEFORMAT_LONG, System.Globalization.CultureInfo.InvariantCulture) & EchoMessages.SPACE & dm.Time.ToString(EchoMessages.TIMEFORMAT_LONG_ms, System.Globalization.CultureInfo.InvariantCulture)
        str.Append(timestr)
        str.Append(EchoMessages.COLON & pressure_bar.ToString)
        str.Append(EchoMessages.COLON & surfaceRef_bar.ToString)
        str.Append(EchoMessages.COLON & temp_celsius.ToString)

        ' The folder is created on every call, and any write failure is swallowed so that a file
        ' problem never stops the live values from updating.
        Try
            My.Computer.FileSystem.CreateDirectory(_dive.DiveDataFolderPath)
            IO.File.AppendAllText(_dive.DiveDataFullPath, str.ToString & Environment.NewLine, Text.Encoding.UTF8)
        Catch ex As Exception
        End Try

        Dim diffp As Double = pressure_bar - surfaceRef_bar

        ProcessMeasurements(diffp, temp_celsius, pressureVariation)
        ActiveSeries.AddPoint(Now.ToOADate, -Depth)
        ' Before the dive starts, only the last five minutes of trace are kept.
        If Not _dive.Outline.DiveIsStarted Then
            ActiveSeries.Clear_KeepLastMinutes(5)
        End If
    End Sub

    ''' <summary>
    ''' Depth and speed use the same bar-to-depth conversion in the table family's unit; EAD and
    ''' ppO2 read Depth, so they must be computed after _depth is set. Notifications follow all
    ''' assignments, so listeners see a consistent set.
    ''' </summary>
    Private Overloads Sub ProcessMeasurements(diffP_Bar As Double, temp_celsius As Double, pressureVariation As Double)
        _diffP = diffP_Bar
        _depth = DecoLibrary.DecoConversionUtilities.BarToDepth(diffP_Bar, _dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
        _speed = DecoLibrary.DecoConversionUtilities.BarToDepth(pressureVariation, _dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
        _temp = ConversionUtilities.CelsiusToOther(temp_celsius, My.Settings.TemperatureUnit)
        _ead = DecoLibrary.DecoConversionUtilities.GetEquivalentAirDepth(Me.Depth, _dive.Outline.OxygenLevel, _dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
        _ppo2 = DecoLibrary.DecoConversionUtilities.GetPartialPressureOxygen(Me.Depth, _dive.Outline.OxygenLevel, _dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)

        NotifyPropertyChanged(EchoMessages.LiveMeasurements_DifferencialPressure)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Depth)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Speed)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Temperature)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_EAD)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_PPO2)
    End Sub

    ''' <summary>
    ''' A line with too few fields or an unparsable number fails inside the inner Try and is
    ''' skipped; a file-level error keeps the lines already read.
    ''' </summary>
    Private Sub LoadMeasurements()
        _list.Clear()
        If IO.File.Exists(_dive.DiveDataFullPath) Then
            Try
                Using sr As New IO.StreamReader(_dive.DiveDataFullPath)
                    Do Until sr.EndOfStream
                        Dim fields() As String = sr.ReadLine.Replace(EchoMessages.CHARDOTDECIMALSEPARATOR, EchoMessages.CHAR_DOT).Split(";"c)
                        Try
                            Dim dm As New DmReadingData
                            dm.Pressure = StringUtilities.DoubleFS(fields(1))
                            dm.SurfaceReference = StringUtilities.DoubleFS(fields(2))
                            dm.Temperature = StringUtilities.DoubleFS(fields(3))
                            ' A timestamp containing the dot character is rewritten so that its
                            ' date part uses dashes and its time part colons; a timestamp with no
                            ' space-separated time part throws here and the line is dropped.
                            If (fields(0)?.Contains(EchoMessages.CHAR_DOT)).GetValueOrDefault Then
                                Dim dateParts = fields(0).Split(" "c)
                                dateParts(0) = dateParts(0).Replace("."c, "-"c)
                                dateParts(1) = dateParts(1).Replace("."c, ":"c)
                                fields(0) = String.Join(EchoMessages.SPACE, dateParts)
                            End If
                            Dim timein As Date = Date.MinValue
                            ' On failure TryParseExact leaves timein at Date.MinValue, which
                            ' triggers the culture-dependent TryParse fallback; if that also fails
                            ' the reading is discarded.
                            Date.TryParseExact(fields(0), EchoMessages.TIMEFORMAT_MILLISECONDS, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, timein)
                            If timein <> Date.MinValue Then
                                dm.Time = timein
                                _list.Add(dm)
                            Else
                                If Date.TryParse(fields(0), timein) Then
                                    dm.Time = timein
                                    _list.Add(dm)
                                End If
                            End If

                        Catch ex As Exception
                        End Try
                    Loop
                    sr.Close()
                End Using
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Redraws the trace from readings later than five minutes before the dive start. If the dive
    ''' is not started or its start time is unset, dateFrom stays MinValue, no reading passes, and
    ''' the series ends up empty.
    ''' </summary>
    Private Sub PlotList()

        Dim dateFrom As Date
        If _dive.Outline.DiveIsStarted AndAlso _dive.Outline.DiveStartedTime <> Date.MinValue Then
            dateFrom = _dive.Outline.DiveStartedTime.Subtract(New TimeSpan(0, 5, 0))
        Else
            dateFrom = Date.MinValue
        End If
        Dim filteredlist As New List(Of PlotLibrary.AxPoint)
        Dim diffp As Double
        For Each dms As DmReadingData In _list
            If dateFrom <> Date.MinValue AndAlso dms.Time > dateFrom Then
                diffp = dms.Pressure - dms.SurfaceReference
                ' Example: pressure 3.0 with reference 1.0 gives diffp 2.0, and converting -2.0
                ' bar plots the point below zero, matching the -Depth points added live.
                Dim pointDepth As Double = DecoLibrary.DecoConversionUtilities.BarToDepth(-diffp, _dive.Outline.DecoTableManager.FamilyDetail.DepthUnit)
                filteredlist.Add(New PlotLibrary.AxPoint(dms.Time.ToOADate, pointDepth))
            End If
        Next

        ' Clearing first keeps repeated redraws from duplicating points.
        ActiveSeries.Clear()
        ActiveSeries.DefaultColor = Me.Color
        ActiveSeries.AddPoints(filteredlist)
    End Sub

    ''' <summary>
    ''' Resets the live values but keeps _list, so the redraw still shows the stored trace.
    ''' </summary>
    Friend Sub Clear()
        Me._diffP = Double.NaN
        Me._depth = Double.NaN
        Me._speed = Double.NaN
        Me._temp = Double.NaN
        Me._ead = Double.NaN
        Me._ppo2 = Double.NaN
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_DifferencialPressure)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Depth)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Speed)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Temperature)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_EAD)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_PPO2)
        PlotList()
    End Sub

    ''' <summary>
    ''' Called when the dive's planning changes. Readings are recorded as they arrive, so there is
    ''' no interval to change; the trace is redrawn in the depth unit of the new table family.
    ''' </summary>
    Friend Sub UpdateSampleRate()
        PlotList()
    End Sub

    ''' <summary>
    ''' The redraw after notifying is what applies the new colour to the trace.
    ''' </summary>
    Friend Sub SetColor(ByVal aa As Integer, ByVal rr As Integer, gg As Integer, bb As Integer)
        _color = Color.FromArgb(aa, rr, gg, bb)
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Color)
        PlotList()
    End Sub

    ''' <summary>
    ''' Values are reset when the dive is completed or the newest reading is more than 2 seconds
    ''' old, e.g. 3 s of silence. With fewer than two readings only the completion check applies,
    ''' and unlike Clear there is no redraw.
    ''' </summary>
    Friend Sub CheckTimeout()
        Dim flagDeleteMeasures As Boolean = False
        If _dive.Outline.DiveIsCompleted Then flagDeleteMeasures = True
        If Me._list.Count > 1 Then
            Dim timewait As TimeSpan = Now.Subtract(_list.Last.Time)
            If timewait.TotalSeconds > 2 Then
                flagDeleteMeasures = True
            End If
        End If
        If flagDeleteMeasures Then
            _diffP = Double.NaN
            _depth = Double.NaN
            _speed = Double.NaN
            _temp = Double.NaN
            _ead = Double.NaN
            _ppo2 = Double.NaN
            NotifyPropertyChanged(EchoMessages.LiveMeasurements_DifferencialPressure)
            NotifyPropertyChanged(EchoMessages.LiveMeasurements_Depth)
            NotifyPropertyChanged(EchoMessages.LiveMeasurements_Speed)
            NotifyPropertyChanged(EchoMessages.LiveMeasurements_Temperature)
            NotifyPropertyChanged(EchoMessages.LiveMeasurements_EAD)
            NotifyPropertyChanged(EchoMessages.LiveMeasurements_PPO2)
        End If
    End Sub
#End Region

#Region "Structures"
    Structure DmReadingData
        Public Property Pressure As Double
        Public Property Temperature As Double
        Public Property Time As Date
        Public Property SurfaceReference As Double
    End Structure


#End Region

#Region "Xml"
    ''' <summary>
    ''' True only when LoadFromXmlNode received Nothing.
    ''' </summary>
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements DataStorageLibrary.IXmlObject.XmlLoadingFailed
        Get
            Return _loadingFailed
        End Get
    End Property
    Private _loadingFailed As Boolean

    ''' <summary>
    ''' Only the four colour components are written; the readings are saved in the dive data file
    ''' instead.
    ''' </summary>
    Public Function CreateXmlNode(xmlDoc As XmlDocument, nodename As String) As XmlElement Implements DataStorageLibrary.IXmlObject.CreateXmlNode
        Dim new_Node As XmlElement = xmlDoc.CreateElement(nodename)

        XmlUtilities.AppendChild(xmlDoc, new_Node, Me.Color.A, DataFiles.Elements_LiveMeasurements.Color_Alpha)
        XmlUtilities.AppendChild(xmlDoc, new_Node, Me.Color.R, DataFiles.Elements_LiveMeasurements.Color_Red)
        XmlUtilities.AppendChild(xmlDoc, new_Node, Me.Color.G, DataFiles.Elements_LiveMeasurements.Color_Green)
        XmlUtilities.AppendChild(xmlDoc, new_Node, Me.Color.B, DataFiles.Elements_LiveMeasurements.Color_Blue)

        Return new_Node
    End Function

    Private Sub LoadFromXmlNode(m_Node As System.Xml.XmlNode) Implements DataStorageLibrary.IXmlObject.LoadFromXmlNode
        Me._loadingFailed = False

        If m_Node Is Nothing Then
            Me._loadingFailed = True
            Exit Sub
        End If

        Dim aa As Integer = XmlUtilities.LoadElement_Integer(m_Node, DataFiles.Elements_LiveMeasurements.Color_Alpha, 255)
        Dim rr As Integer = XmlUtilities.LoadElement_Integer(m_Node, DataFiles.Elements_LiveMeasurements.Color_Red, 29)
        Dim gg As Integer = XmlUtilities.LoadElement_Integer(m_Node, DataFiles.Elements_LiveMeasurements.Color_Green, 16)
        Dim bb As Integer = XmlUtilities.LoadElement_Integer(m_Node, DataFiles.Elements_LiveMeasurements.Color_Blue, 1)

        _color = Color.FromArgb(aa, rr, gg, bb)
        ' No redraw here; the XML constructor calls PlotList once the readings are loaded.
        NotifyPropertyChanged(EchoMessages.LiveMeasurements_Color)
    End Sub

#End Region

End Class

''' <summary>
''' One-way converter: any value that does not parse as a Double, including Nothing, is shown as the
''' EchoMessages.CLOSE text, and ConvertBack returns Nothing.
''' </summary>
Public Class Conv_DoubleToTimeString
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim res As String = ""
        Dim toconvert As Double = Double.NaN
        If Double.TryParse(value, toconvert) Then
            res = StringUtilities.TimeDoubleTS(toconvert)
        Else
            res = EchoMessages.CLOSE
        End If
        Return res
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
