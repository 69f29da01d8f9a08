Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' One dive plan: the gas (OxygenLevel, 21 = air), the family and table, the first level and the
''' further levels, the default (computed) and the custom (picked) schedules, and the two series
''' that draw the plan and the table row. Every change recomputes both schedules.
''' </summary>
Public Class Planning
    Inherits ObservableObject
    Implements IDisposable

    Public ReadOnly Property DecoTableManager As DecoTableManager
    Public ReadOnly Property ScheduleEditor As ScheduleEditor
    Public ReadOnly Property CustomEditor As CustomScheduleEditor
    Public ReadOnly Property FirstLevel As New MultiLevel With {.Name = Strings.Dive_Level & " 1"}
    ''' <summary>
    ''' The levels after the first one.
    ''' </summary>
    Public ReadOnly Property Levels As New ObservableCollection(Of MultiLevel)

    Public ReadOnly Property Series_Planning As New AxSeries(True, "", 2, SeriesChartType.Line, ChartDashStyle.Solid, ColorA1)
    Public ReadOnly Property Series_Max As New AxSeries(True, "", 2, SeriesChartType.Line, ChartDashStyle.Dash, ColorB2)

    ''' <summary>
    ''' Where the series start; Nothing draws them from now.
    ''' </summary>
    Public Property StartTime As Date

    Protected Sub New(f As TableFamily, unit As DepthUnit)
        DecoTableManager = New DecoTableManager(f, unit)
        ScheduleEditor = New ScheduleEditor(Me)
        CustomEditor = New CustomScheduleEditor(Me)
        AddHandler DecoTableManager.TableChanged, AddressOf Input_Changed
        AddHandler FirstLevel.Changed, AddressOf Input_Changed
    End Sub

    Private _oxygen As Double = 21
    Public Property OxygenLevel As Double
        Get
            Return _oxygen
        End Get
        Set(value As Double)
            If _oxygen = value Then Return
            _oxygen = value
            NotifyPropertyChanged(NameOf(OxygenLevel))
            Compute()
        End Set
    End Property

    Private _custom As Boolean
    Public Property CustomIsSelected As Boolean
        Get
            Return _custom
        End Get
        Set(value As Boolean)
            _custom = value
            NotifyPropertyChanged(NameOf(CustomIsSelected))
            NotifyPropertyChanged(NameOf(SelectedDecoSchedule))
        End Set
    End Property

    Public ReadOnly Property FirstLevelDepth As Double
        Get
            Return FirstLevel.Depth
        End Get
    End Property
    Public ReadOnly Property FirstLevelBottomTime As Double
        Get
            Return FirstLevel.TargetTime
        End Get
    End Property

    ''' <summary>
    ''' The first level's bottom time and, on a valid multi-level dive, the travel and time of the
    ''' other levels.
    ''' </summary>
    Public ReadOnly Property TotalBottomTime As Double
        Get
            Dim t As Double = FirstLevel.TargetTime
            If ScheduleEditor.MultiLevelDive_IsValid Then
                t += FirstLevel.MoveToNextTime
                For Each l In ScheduleEditor.MultiLevelDive_ValidLevels
                    t += l.TargetTime + l.MoveToNextTime
                Next
            End If
            Return t
        End Get
    End Property

    Public ReadOnly Property SelectedDecoSchedule As DecoSchedule
        Get
            If CustomIsSelected Then Return CustomEditor.DecoSchedule
            Return ScheduleEditor.DecoSchedule
        End Get
    End Property

    ''' <summary>
    ''' The gas name the schedules' steps carry: air at 21 % oxygen, else nitrox with its percentage.
    ''' </summary>
    Friend ReadOnly Property GasName As String
        Get
            If _oxygen = 21 Then Return Strings.Gas_Air
            Return Strings.Gas_Nitrox & _oxygen.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property

    Friend ReadOnly Property StartOrNow As Date
        Get
            If StartTime = Nothing Then Return Now
            Return StartTime
        End Get
    End Property

    ''' <summary>
    ''' The run time in minutes: bottom time, the steps of the selected schedule and the ascent to
    ''' the surface from the last step (or from the bottom without steps).
    ''' </summary>
    Public Function GetDiveTime() As Double
        Return Profile(SelectedDecoSchedule, If(CustomIsSelected, Nothing, Me)).Last.Item1
    End Function

    Public Sub DefaultEditor_ChangeDepth(d As Double)
        FirstLevel.Depth = d
    End Sub
    Public Sub DefaultEditor_ChangeBT(t As Double)
        FirstLevel.TargetTime = t
    End Sub
    ''' <summary>
    ''' A new level one table step (10 fsw or 3 msw) shallower than the last, for 10 minutes.
    ''' </summary>
    Public Sub DefaultEditor_AddLevel()
        Dim last = If(Levels.Count > 0, Levels.Last, FirstLevel)
        Dim stepDepth As Double = If(DecoTableManager.FamilyDetail.DepthUnit = DepthUnit.MSW, 3, 10)
        AddLevel(New MultiLevel With {.Name = Strings.Dive_Level & " " & (Levels.Count + 2), .Depth = Math.Max(0, last.Depth - stepDepth), .TargetTime = 10})
        Compute()
    End Sub
    Public Sub DefaultEditor_RemoveLevel(l As MultiLevel)
        If l Is Nothing OrElse Not Levels.Contains(l) Then Return
        RemoveHandler l.Changed, AddressOf Input_Changed
        Levels.Remove(l)
        Compute()
    End Sub
    Private Sub AddLevel(l As MultiLevel)
        AddHandler l.Changed, AddressOf Input_Changed
        Levels.Add(l)
    End Sub

    Private Sub Input_Changed(sender As Object, e As EventArgs)
        Compute()
    End Sub

    Friend Sub Compute()
        ScheduleEditor.Compute()
        CustomEditor.Compute()
        NotifyPropertyChanged(String.Empty)
    End Sub

    ''' <summary>
    ''' (minutes, depth) corners of a dive: with a planning its levels, else the table row of the
    ''' schedule; then the schedule's steps and the ascent to the surface.
    ''' </summary>
    Private Function Profile(s As DecoSchedule, p As Planning) As List(Of Tuple(Of Double, Double))
        Dim fd = DecoTableManager.FamilyDetail
        Dim pts As New List(Of Tuple(Of Double, Double)) From {Tuple.Create(0.0, 0.0)}
        Dim t As Double = 0
        Dim depth As Double = 0
        If p IsNot Nothing Then
            depth = p.FirstLevel.Depth
            t = p.FirstLevel.DescentTime
            pts.Add(Tuple.Create(t, depth))
            t = Math.Max(t, p.FirstLevel.TargetTime)
            pts.Add(Tuple.Create(t, depth))
            If p.ScheduleEditor.MultiLevelDive_IsValid Then
                Dim prev = p.FirstLevel
                For Each l In p.ScheduleEditor.MultiLevelDive_ValidLevels
                    t += prev.MoveToNextTime
                    pts.Add(Tuple.Create(t, l.Depth))
                    t += l.TargetTime
                    pts.Add(Tuple.Create(t, l.Depth))
                    depth = l.Depth
                    prev = l
                Next
            End If
        ElseIf Not Double.IsNaN(s.TableDepthVal) AndAlso Not Double.IsInfinity(s.TableDepthVal) AndAlso Not Double.IsInfinity(s.TableBottomTimeVal) Then
            depth = s.TableDepthVal
            pts.Add(Tuple.Create(depth / fd.DescentSpeed, depth))
            t = s.TableBottomTimeVal
            pts.Add(Tuple.Create(t, depth))
        End If
        For Each st In s.Steps
            If st.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP)) Then
                pts.Add(Tuple.Create(t, st.Depth))
                t += st.TotalTime
                pts.Add(Tuple.Create(t, st.Depth))
            Else
                t += st.TotalTime
            End If
            depth = st.Depth
        Next
        If depth > 0 AndAlso fd.WaterAscentSpeed > 0 Then
            t += depth / fd.WaterAscentSpeed
            pts.Add(Tuple.Create(t, 0.0))
        End If
        Return pts
    End Function

    Private Sub Fill(series As AxSeries, pts As List(Of Tuple(Of Double, Double)))
        Dim start = StartOrNow
        series.Clear()
        series.AddPoints(pts.Select(Function(x) New AxPoint(start.AddMinutes(x.Item1).ToOADate, -x.Item2)).ToList)
    End Sub

    ''' <summary>
    ''' The planned profile: time (OLE date from StartTime) against minus the depth.
    ''' </summary>
    Public Sub UpdateOutputSeries_Planning()
        Series_Planning.DefaultColor = ColorA1
        Fill(Series_Planning, Profile(SelectedDecoSchedule, If(CustomIsSelected, Nothing, Me)))
    End Sub

    ''' <summary>
    ''' The profile of the table row: table depth for the table bottom time, then its stops. Empty
    ''' without a row.
    ''' </summary>
    Public Sub UpdateOutputSeries_Max()
        Series_Max.DefaultColor = ColorB2
        Dim s = SelectedDecoSchedule
        If Double.IsNaN(s.TableDepthVal) OrElse Double.IsInfinity(s.TableDepthVal) OrElse Double.IsInfinity(s.TableBottomTimeVal) Then
            Series_Max.Clear()
        Else
            Fill(Series_Max, Profile(s, Nothing))
        End If
    End Sub

#Region "XML"
    Friend Sub WriteXml(doc As XmlDocument, e As XmlElement)
        XmlUtilities.AppendChild(doc, e, DecoTableManager.Family, "Family")
        XmlUtilities.AppendChild(doc, e, DecoTableManager.SelectedTable, "Table")
        XmlUtilities.AppendChild(doc, e, DecoTableManager.UnitIfUnspecified, "Unit")
        XmlUtilities.AppendChild(doc, e, OxygenLevel, "Oxygen")
        XmlUtilities.AppendChild(doc, e, CustomIsSelected, "CustomSelected")
        XmlUtilities.AppendChild(doc, e, CustomEditor.CustomDepthIndex, "CustomDepthIndex")
        XmlUtilities.AppendChild(doc, e, CustomEditor.CustomBottomTimeIndex, "CustomBottomTimeIndex")
        If ScheduleEditor.AscentSpeedIsSet Then XmlUtilities.AppendChild(doc, e, ScheduleEditor.CustomAscentSpeedValue, "AscentSpeed")
        Dim r = ScheduleEditor.ModRiskFactors
        XmlUtilities.AppendChild(doc, e, r.Workload, "Workload")
        XmlUtilities.AppendChild(doc, e, r.ThermalComfort, "ThermalComfort")
        XmlUtilities.AppendChild(doc, e, r.BMIOver30, "BMIOver30")
        XmlUtilities.AppendChild(doc, e, r.AgeOver50, "AgeOver50")
        XmlUtilities.AppendChild(doc, e, r.Sedentary, "Sedentary")
        Dim m = ScheduleEditor.ModRepetitive
        XmlUtilities.AppendChild(doc, e, m.DataSource, "RepetitiveSource")
        WriteRepetitive(doc, e, m.Data, "RepetitiveData")
        WriteRepetitive(doc, e, m.CustomData, "RepetitiveCustom")
        For Each l In {FirstLevel}.Concat(Levels)
            Dim le = XmlUtilities.AppendChild(doc, e, Nothing, "Level")
            XmlUtilities.AppendChild(doc, le, l.Depth, "Depth")
            XmlUtilities.AppendChild(doc, le, l.TargetTime, "Time")
            If l.Reached <> Nothing Then XmlUtilities.AppendChild(doc, le, l.Reached, "Reached")
            If l.Left <> Nothing Then XmlUtilities.AppendChild(doc, le, l.Left, "Left")
        Next
    End Sub

    Private Shared Sub WriteRepetitive(doc As XmlDocument, e As XmlElement, d As RepetitiveDiveData, name As String)
        If d Is Nothing Then Return
        Dim de = XmlUtilities.AppendChild(doc, e, Nothing, name)
        XmlUtilities.AppendChild(doc, de, d.LastSurfaceReached, "SurfaceReached")
        XmlUtilities.AppendChild(doc, de, d.LastGroup, "Group")
        XmlUtilities.AppendChild(doc, de, d.LastBottomTime, "BottomTime")
        XmlUtilities.AppendChild(doc, de, d.LastDeltaP, "DeltaP")
    End Sub

    Private Shared Function ReadRepetitive(n As XmlNode) As RepetitiveDiveData
        If n Is Nothing Then Return Nothing
        Return New RepetitiveDiveData With {.LastSurfaceReached = XmlUtilities.LoadElement_Date(n, "SurfaceReached"),
            .LastGroup = XmlUtilities.LoadElement_String(n, "Group"), .LastBottomTime = XmlUtilities.LoadElement_Double(n, "BottomTime"),
            .LastDeltaP = XmlUtilities.LoadElement_Double(n, "DeltaP")}
    End Function

    ''' <summary>
    ''' Reads what WriteXml wrote; False when the node holds no planning.
    ''' </summary>
    Friend Function ReadXml(n As XmlNode) As Boolean
        If n Is Nothing OrElse n("Family") Is Nothing Then Return False
        RemoveHandler DecoTableManager.TableChanged, AddressOf Input_Changed
        DecoTableManager.UnitIfUnspecified = XmlUtilities.LoadElement_Enum(n, "Unit", DepthUnit.FSW)
        DecoTableManager.Family = XmlUtilities.LoadElement_Enum(n, "Family", TableFamily.USN)
        DecoTableManager.SelectedTable = XmlUtilities.LoadElement_String(n, "Table")
        AddHandler DecoTableManager.TableChanged, AddressOf Input_Changed
        _oxygen = XmlUtilities.LoadElement_Double(n, "Oxygen", 21)
        _custom = XmlUtilities.LoadElement_Boolean(n, "CustomSelected")
        Dim r = ScheduleEditor.ModRiskFactors
        r.Workload = XmlUtilities.LoadElement_Enum(n, "Workload", Workloads.Low_Medium)
        r.ThermalComfort = XmlUtilities.LoadElement_Enum(n, "ThermalComfort", ThermalComforts.Comfortable)
        r.BMIOver30 = XmlUtilities.LoadElement_Boolean(n, "BMIOver30")
        r.AgeOver50 = XmlUtilities.LoadElement_Boolean(n, "AgeOver50")
        r.Sedentary = XmlUtilities.LoadElement_Boolean(n, "Sedentary")
        Dim m = ScheduleEditor.ModRepetitive
        m.DataSource = XmlUtilities.LoadElement_Enum(n, "RepetitiveSource", RepetitiveDataSource.FromData)
        m.Data = ReadRepetitive(n("RepetitiveData"))
        m.CustomData = If(ReadRepetitive(n("RepetitiveCustom")), New RepetitiveDiveData)
        If n("AscentSpeed") IsNot Nothing Then ScheduleEditor.CustomAscentSpeedValue = XmlUtilities.LoadElement_Double(n, "AscentSpeed")
        Dim i As Integer = 0
        For Each le As XmlNode In n.SelectNodes("Level")
            Dim l = If(i = 0, FirstLevel, New MultiLevel With {.Name = Strings.Dive_Level & " " & (i + 1)})
            l.Depth = XmlUtilities.LoadElement_Double(le, "Depth")
            l.TargetTime = XmlUtilities.LoadElement_Double(le, "Time")
            l.Reached = XmlUtilities.LoadElement_Date(le, "Reached")
            l.Left = XmlUtilities.LoadElement_Date(le, "Left")
            If i > 0 Then AddLevel(l)
            i += 1
        Next
        CustomEditor.CustomDepthIndex = XmlUtilities.LoadElement_Integer(n, "CustomDepthIndex")
        CustomEditor.CustomBottomTimeIndex = XmlUtilities.LoadElement_Integer(n, "CustomBottomTimeIndex")
        Compute()
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Clears the series. The planning's handlers join only its own parts and stay, so a template
    ''' that a page disposes (the settings' own) still recomputes when it is shown again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Series_Planning.Clear()
        Series_Max.Clear()
    End Sub
End Class

''' <summary>
''' A named planning kept in the configuration file, or the plan of one dive.
''' </summary>
Public Class PlanningTemplate
    Inherits Planning
    Implements IXmlObject

    Public Property RefName As String

    ''' <summary>
    ''' A new planning of the family at depth for bottomtime minutes. levels is the number of
    ''' levels it starts with (1: the first level only).
    ''' </summary>
    Public Sub New(f As TableFamily, unit As DepthUnit, depth As Double, bottomtime As Double, levels As Integer)
        MyBase.New(f, unit)
        FirstLevel.Depth = depth
        FirstLevel.TargetTime = bottomtime
        For i As Integer = 2 To levels
            DefaultEditor_AddLevel()
        Next
        Compute()
    End Sub

    ''' <summary>
    ''' A copy of a planning for a diver: his last dive for a repetitive dive and his risk factors
    ''' (either may be Nothing, which keeps the planning's).
    ''' </summary>
    Public Sub New(p As Planning, repetitive As RepetitiveDiveData, riskfactors As DiverRiskFactorData)
        MyBase.New(p.DecoTableManager.Family, p.DecoTableManager.UnitIfUnspecified)
        Dim doc As New XmlDocument
        Dim e = doc.CreateElement("Planning")
        p.WriteXml(doc, e)
        ReadXml(e)
        If TypeOf p Is PlanningTemplate Then RefName = DirectCast(p, PlanningTemplate).RefName
        StartTime = p.StartTime
        If repetitive IsNot Nothing Then ScheduleEditor.ModRepetitive.Data = repetitive
        If riskfactors IsNot Nothing Then
            ScheduleEditor.ModRiskFactors.AgeOver50 = riskfactors.AgeOver50
            ScheduleEditor.ModRiskFactors.BMIOver30 = riskfactors.BmiOver30
            ScheduleEditor.ModRiskFactors.Sedentary = riskfactors.Sedentary
        End If
    End Sub

    ''' <summary>
    ''' A planning with the gas, family and table of a dive that has none.
    ''' </summary>
    Public Sub New(o As DiveOutline)
        Me.New(o.Own, Nothing, Nothing)
    End Sub

    Public Sub New(n As XmlNode)
        MyBase.New(TableFamily.USN, DepthUnit.FSW)
        Try
            LoadFromXmlNode(n)
        Catch ex As Exception
            _XmlLoadingFailed = True
        End Try
    End Sub

    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed

    Public Function CreateXmlNode(doc As XmlDocument, nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        Dim e = doc.CreateElement(nodename)
        XmlUtilities.AppendChild(doc, e, RefName, "Name")
        WriteXml(doc, e)
        Return e
    End Function

    Public Sub LoadFromXmlNode(n As XmlNode) Implements IXmlObject.LoadFromXmlNode
        _XmlLoadingFailed = Not ReadXml(n)
        If Not _XmlLoadingFailed Then RefName = XmlUtilities.LoadElement_String(n, "Name")
    End Sub

    Public Overrides Function ToString() As String
        Return RefName
    End Function
End Class
