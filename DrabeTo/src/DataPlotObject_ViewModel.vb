' Presents one sensor channel of a data plot: a readable sensor type and channel label, the
' address and device name, and toggles that add or remove its series in the parent plot and chart
' or redraw it. The line color comes from a fixed palette of five brushes. The constructor selects
' the brush that matches the data object's current color; otherwise it forces the first brush,
' which also recolors the series.
Imports SensorsLibrary
Imports System.Collections.ObjectModel
Imports SensorsLibrary.Modbus
Imports System.Windows.Media

Public Class DataPlotObject_ViewModel
	Inherits SelectableObject_ViewModel


#Region " Properties "
	Private _Parent As DataPlot_ViewModel

	Private _SelectedBrush As SolidColorBrush
	''' <summary>
	''' The plotted channel; it is set once in the constructor, and every property reads through it.
	''' </summary>
	Private _Data As DataPlot.DataObject

	Public ReadOnly Property DataObject() As DataPlot.DataObject
		Get
			Return _Data
		End Get
	End Property

	''' <summary>
	''' Lorrotro and SatSystems share the gas analyzer label; types without a listed label fall back
	''' to their enum name.
	''' </summary>
	Public ReadOnly Property TypeStr As String
		Get
			If DataObject.Sensor.Type = SensorTypes.Keller Then
				Return My.Resources.SensorKeller
			ElseIf DataObject.Sensor.Type = SensorTypes.Lorrotro Or DataObject.Sensor.Type = SensorTypes.SatSystems Then
				Return My.Resources.SensorGasAnalyzer
			ElseIf DataObject.Sensor.Type = SensorTypes.Cygnus Then
				Return My.Resources.SensorCygnus
			ElseIf DataObject.Sensor.Type = SensorTypes.Modbus Then
				Return My.Resources.SensorModbus
			Else
				Return DataObject.Sensor.Type.ToString
			End If
		End Get
	End Property
	''' <summary>
	''' Keller channel 1 gives the pressure label with the depth unit and channel 2 the temperature
	''' label. Other Keller or Cygnus channels drop through to the empty string at the end.
	''' </summary>
	Public ReadOnly Property SubTypeStr As String
		Get
			If DataObject.Sensor.Type = SensorTypes.Keller Then
				If DataObject.Channel = 1 Then
					Return My.Resources.KellerPa & My.Settings.DefaultDepthUnit.ToString & My.Resources.UnitClose
				ElseIf DataObject.Channel = 2 Then
					Return My.Resources.KellerdegC & My.Settings.TemperatureUnit.ToString & My.Resources.UnitClose
				End If
			ElseIf DataObject.Sensor.Type = SensorTypes.Lorrotro Or DataObject.Sensor.Type = SensorTypes.SatSystems Then
				' Assumes that both gas analyzer types implement IGasAnalyzer.
				Dim ga = CType(DataObject.Sensor, IGasAnalyzer)
				' A channel outside 1 to 4 leaves this value in place, so it normally ends in Case
				' Else.
				Dim units As String = My.Resources.NA
				Select Case DataObject.Channel
					Case 1
						units = ga.Unit1
					Case 2
						units = ga.Unit2
					Case 3
						units = ga.Unit3
					Case 4
						units = ga.Unit4
				End Select
				' Cases are compared against the configured unit strings in order, and the first
				' equal one wins, so if two settings hold the same text, the earlier case decides
				' the label.
				Select Case units
					Case My.Settings.airu_temperature
						Return My.Resources.KellerdegC & My.Settings.TemperatureUnit.ToString & My.Resources.UnitClose
					Case My.Settings.AirU_CurrentpH2
						Return My.Resources.AupH2_pp4
					Case My.Settings.AirU_CurrentpO2
						Return My.Resources.AupO2_pp7
					Case My.Settings.AirU_Currentpp02
						Return My.Resources.AupO2_pp12
					Case My.Settings.AirU_TotalVol
						Return My.Resources.AupO2_pp13
					Case My.Settings.AirU_Depth
						Return My.Resources.AuDepth & My.Settings.DefaultDepthUnit.ToString & My.Resources.UnitClose
					Case My.Settings.AirV_TIDV
						Return My.Resources.AuTIDV_pp14
					Case My.Settings.AirU_Unit8
						Return My.Resources.AuUnit8
					Case My.Settings.AirU_Unit9
						Return My.Resources.AuUnit9
					Case My.Settings.AirU_Pressure
						Return My.Resources.KellerPa & My.Settings.DefaultDepthUnit.ToString & My.Resources.UnitClose
					Case My.Settings.AirU_Depth2
						Return My.Resources.AuDepth2 & My.Settings.DefaultDepthUnit.ToString & My.Resources.UnitClose
					Case My.Settings.AirU_Unit12
						Return My.Resources.AuUnit12
					Case My.Settings.AirU_Unit13
						Return My.Resources.AuUnit13
					Case My.Settings.AirU_Unit14
						Return My.Resources.AuUnit14
					Case My.Settings.AirU_Unit15
						Return My.Resources.AuUnit15
					Case Else
						Return My.Resources.NA
				End Select
			ElseIf DataObject.Sensor.Type = SensorTypes.Cygnus Then
				If DataObject.Channel = 1 Then
					Return My.Resources.CygdegC_1
				ElseIf DataObject.Channel = 2 Then
					Return My.Resources.CygSetPoint
				ElseIf DataObject.Channel = 3 Then
					Return My.Resources.CygStatusWord
				End If
			ElseIf DataObject.Sensor.Type = SensorTypes.Modbus Then
				' Modbus channels are counted 1-based over only those parameters that are read
				' and are not ASCII strings. With [numeric A, ASCII B, numeric
				' C], channel 2 is C.
				Dim i = 1
				For Each p In CType(DataObject.Sensor, IModbus)?.Parameters
					If (p.Attrib And SensorsLibrary.Modbus.Attribute.Read) <> 0 Then
						If p.Repres <> Representation.StringASCII Then
							If i = DataObject.Channel Then
								' Trims the prepend and append texts and joins the non-empty ones
								' with the slash resource; for example, a prepend of "bar " and an
								' empty append give just "bar".
								Dim units = String.Join(My.Resources.Slash, {p.UnitPrepend?.TrimEnd(), p.UnitAppend?.TrimStart()}.Where(Function(s)
																																			Return Not String.IsNullOrEmpty(s)
																																		End Function))
								' A blank parameter name falls back to the generic parameter text.
								' Units are wrapped in the bracket resources, or replaced by the
								' slash resource when there are none.
								Return If(String.IsNullOrWhiteSpace(p.Name), My.Resources.Parameter, p.Name) & If(String.IsNullOrWhiteSpace(units), My.Resources.Slash, My.Resources.OArgen & units & My.Resources.CArgen)
							Else
								i += 1
							End If
						End If
					End If
				Next
			End If
			' Reached for unmatched Keller or Cygnus channels, a Modbus channel number beyond the
			' counted parameters, and sensor types with no sublabel.
			Return String.Empty
		End Get
	End Property
	Public ReadOnly Property AddressStr As String
		Get
			Return DataObject.Sensor.Address.ToString
		End Get
	End Property
	Public ReadOnly Property Name As String
		Get
			Return DataObject.Sensor.DeviceName
		End Get
	End Property
	''' <summary>
	''' Changing Log keeps the parent's plot object list and chart series in line with it; the
	''' parent's depth series is recomputed after every set.
	''' </summary>
	Public Property IsLogged As Boolean
		Get
			Return DataObject.Log
		End Get
		Set(value As Boolean)
			DataObject.Log = value
			If value = True Then
				_Parent.Plot.Objects.Add(DataObject)
				_Parent.Chart.AddSeries(DataObject.Series, True, True)
			Else
				_Parent.Plot.Objects.Remove(DataObject)
				_Parent.Chart.RemoveSeries(DataObject.Series)
			End If
			NotifyPropertyChanged(NameOf(IsLogged))
			_Parent.UpdateDepthSeries()
		End Set
	End Property
	Public Property IsDisplayed As Boolean
		Get
			Return DataObject.Display
		End Get
		Set(value As Boolean)
			' Hiding only redraws the series; it stays in the chart and in the plot's object list.
			DataObject.Display = value
			DataObject.ReDrawSeries()
			NotifyPropertyChanged(NameOf(IsDisplayed))
		End Set
	End Property
	Public Property SelectedBrush As SolidColorBrush		'Used to set the color of the line
		Get
			Return _SelectedBrush
		End Get
		Set(value As SolidColorBrush)
			_SelectedBrush = value
			' Compared channel by channel because the brush holds a WPF color and the data object
			' a System.Drawing color; when they are equal, only the stored brush changes, with no
			' redraw and no notification.
			If DataObject.Color.A <> _SelectedBrush.Color.A Or DataObject.Color.R <> _SelectedBrush.Color.R Or DataObject.Color.G <> _SelectedBrush.Color.G Or DataObject.Color.B <> _SelectedBrush.Color.B Then
				DataObject.Color = System.Drawing.Color.FromArgb(_SelectedBrush.Color.A, _SelectedBrush.Color.R, _SelectedBrush.Color.G, _SelectedBrush.Color.B)
				DataObject.ReDrawSeries()
				NotifyPropertyChanged(NameOf(SelectedBrush))
			End If
		End Set
	End Property
	Private _ColorBrushes As ObservableCollection(Of SolidColorBrush) = New ObservableCollection(Of SolidColorBrush)
	Public ReadOnly Property ColorBrushes As ObservableCollection(Of SolidColorBrush)		'Used to display the color
		Get
			Return _ColorBrushes
		End Get
	End Property
#End Region


#Region " Constructor "
	Public Sub New(parent As DataPlot_ViewModel, obj As DataPlot.DataObject)
		_Parent = parent
		_Data = obj
		Dim c = System.Drawing.Color.Purple
		ColorBrushes.Add(New SolidColorBrush(Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)))
		c = System.Drawing.Color.Blue
		ColorBrushes.Add(New SolidColorBrush(Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)))
		c = System.Drawing.Color.Green
		ColorBrushes.Add(New SolidColorBrush(Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)))
		c = System.Drawing.Color.Orange
		ColorBrushes.Add(New SolidColorBrush(Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)))
		c = System.Drawing.Color.Red
		ColorBrushes.Add(New SolidColorBrush(Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)))
		Dim found As Boolean = False
		' Looks for a palette entry whose ARGB equals the object's existing color, so a saved
		' color that is one of the five is kept.
		For Each b In ColorBrushes
			If DataObject.Color.A = b.Color.A And DataObject.Color.R = b.Color.R And DataObject.Color.G = b.Color.G And DataObject.Color.B = b.Color.B Then
				' Assigned to the field, not the property, so a matching color causes no redraw or
				' notification.
				_SelectedBrush = b
				found = True
				Exit For
			End If
		Next
		' Goes through the setter, so an object whose color is not in the palette, such as black,
		' is recolored to the first brush (purple) and its series redrawn.
		If Not found Then SelectedBrush = ColorBrushes(0)
	End Sub
#End Region

End Class
