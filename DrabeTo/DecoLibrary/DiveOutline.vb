Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' The decompression side of one dive: its plan (a copy of a template, or Nothing for an unplanned
''' dive), the gas, family and table it is dived on, the phase times and the greatest depth reached.
''' Once the ascent has started, the selected schedule is the one of the dive as dived: the greatest
''' depth for the time from leaving the surface to leaving the bottom.
''' </summary>
Public Class DiveOutline
    Implements IXmlObject

    ''' <summary>
    ''' The dive as dived: gas, family, table, risk factors and repetitive data of the plan, with the
    ''' greatest depth and the actual bottom time once known.
    ''' </summary>
    Friend Own As PlanningTemplate

    Public Sub New()
        Own = New PlanningTemplate(TableFamily.USN, DepthUnit.FSW, SurfaceStop, 0, 1)
    End Sub

    Public Sub New(n As XmlNode)
        Me.New()
        LoadFromXmlNode(n)
    End Sub

    Public ReadOnly Property Planning As Planning

    Public ReadOnly Property DecoTableManager As DecoTableManager
        Get
            Return Own.DecoTableManager
        End Get
    End Property
    Public ReadOnly Property ScheduleEditor As ScheduleEditor
        Get
            Return Own.ScheduleEditor
        End Get
    End Property
    Public ReadOnly Property OxygenLevel As Double
        Get
            Return Own.OxygenLevel
        End Get
    End Property
    Public ReadOnly Property IsNitroxDive As Boolean
        Get
            Return Own.OxygenLevel <> 21
        End Get
    End Property

    ''' <summary>
    ''' The dive's first level: the greatest depth reached once the dive has started, else the
    ''' planned one.
    ''' </summary>
    Public ReadOnly Property FirstLevel As MultiLevel
        Get
            If Not DiveIsStarted AndAlso Planning IsNot Nothing Then Return Planning.FirstLevel
            Return Own.FirstLevel
        End Get
    End Property

    Public ReadOnly Property MultiLevelDive As Boolean
        Get
            Return Planning IsNot Nothing AndAlso Planning.ScheduleEditor.MultiLevelDive_IsValid
        End Get
    End Property
    ''' <summary>
    ''' The levels after the first one of a multi-level plan; the running dive sets their Reached
    ''' and Left times.
    ''' </summary>
    Public ReadOnly Property MultiLevelDive_Targets As List(Of MultiLevel)
        Get
            If Planning Is Nothing Then Return New List(Of MultiLevel)
            Return Planning.ScheduleEditor.MultiLevelDive_ValidLevels
        End Get
    End Property

    Private _started, _bottom, _ascent, _surface As Date
    Private _maxDeltaP As Double

    Public Property DiveStartedTime As Date
        Get
            Return _started
        End Get
        Set(value As Date)
            _started = value
            If Planning IsNot Nothing Then Planning.StartTime = value
            Own.StartTime = value
            UpdateActual()
        End Set
    End Property
    Public Property BottomReachedTime As Date
        Get
            Return _bottom
        End Get
        Set(value As Date)
            _bottom = value
        End Set
    End Property
    Public Property AscentStartedTime As Date
        Get
            Return _ascent
        End Get
        Set(value As Date)
            _ascent = value
            UpdateActual()
        End Set
    End Property
    Public Property SurfaceReachedTime As Date
        Get
            Return _surface
        End Get
        Set(value As Date)
            _surface = value
        End Set
    End Property
    ''' <summary>
    ''' The greatest pressure difference to the surface (bar) the dive has reached.
    ''' </summary>
    Public Property MaxWaterDeltaP As Double
        Get
            Return _maxDeltaP
        End Get
        Set(value As Double)
            _maxDeltaP = value
            UpdateActual()
        End Set
    End Property

    Public ReadOnly Property DiveIsStarted As Boolean
        Get
            Return _started <> Nothing
        End Get
    End Property
    Public ReadOnly Property DiveIsCompleted As Boolean
        Get
            Return _surface <> Nothing
        End Get
    End Property

    Public ReadOnly Property DiveStatus As DecoStatus
        Get
            If _surface <> Nothing Then Return DecoStatus.Stage4_surface_is_reached
            If _ascent <> Nothing Then Return DecoStatus.Stage3_dive_is_finished
            If _bottom <> Nothing Then Return DecoStatus.Stage2_bottom_is_reached
            If _started <> Nothing Then Return DecoStatus.Stage1_dive_is_started
            Return DecoStatus.Stage0_dive_not_started
        End Get
    End Property

    ''' <summary>
    ''' From leaving the surface to leaving the bottom (or until now); the planned time before.
    ''' </summary>
    Public ReadOnly Property TotalBottomTime As Double
        Get
            If Not DiveIsStarted Then Return If(Planning IsNot Nothing, Planning.TotalBottomTime, 0)
            Dim e As Date = If(_ascent <> Nothing, _ascent, If(_surface <> Nothing, _surface, Now))
            Return Math.Max(0, e.Subtract(_started).TotalMinutes)
        End Get
    End Property
    ''' <summary>
    ''' From leaving the surface to reaching it (or until now); the planned run time before.
    ''' </summary>
    Public ReadOnly Property DiveTime As Double
        Get
            If Not DiveIsStarted Then Return If(Planning IsNot Nothing, Planning.GetDiveTime, 0)
            Dim e As Date = If(_surface <> Nothing, _surface, Now)
            Return Math.Max(0, e.Subtract(_started).TotalMinutes)
        End Get
    End Property

    ''' <summary>
    ''' The schedule of the dive as dived once the ascent has started; before, the plan's (or, for an
    ''' unplanned dive, the one of the depth reached so far).
    ''' </summary>
    Public ReadOnly Property SelectedDecoSchedule As DecoSchedule
        Get
            If DiveStatus < DecoStatus.Stage3_dive_is_finished AndAlso Planning IsNot Nothing Then Return Planning.SelectedDecoSchedule
            Return Own.SelectedDecoSchedule
        End Get
    End Property

    Public ReadOnly Property Series_Selected As AxSeries
        Get
            Return Own.Series_Planning
        End Get
    End Property
    Public Sub UpdateSelectedSeries()
        Own.UpdateOutputSeries_Planning()
    End Sub

    Private Sub UpdateActual()
        If Not DiveIsStarted Then Return
        Own.DefaultEditor_ChangeDepth(DecoConversionUtilities.BarToDepth(_maxDeltaP, Own.DecoTableManager.FamilyDetail.DepthUnit))
        Own.DefaultEditor_ChangeBT(TotalBottomTime)
    End Sub

    ''' <summary>
    ''' The dive goes without a plan, on the gas, family, unit and table given.
    ''' </summary>
    Public Sub ApplyUnplannedDive(o2 As Double, f As TableFamily, unit As DepthUnit, table As String)
        _Planning = Nothing
        Own.DecoTableManager.UnitIfUnspecified = unit
        Own.DecoTableManager.Family = f
        Own.DecoTableManager.SelectedTable = table
        Own.OxygenLevel = o2
        Own.CustomIsSelected = False
        UpdateActual()
    End Sub

    ''' <summary>
    ''' The dive follows a copy of the template.
    ''' </summary>
    Public Sub ApplyNewPlanningTemplate(t As PlanningTemplate)
        If Planning IsNot Nothing Then Planning.Dispose()
        _Planning = New PlanningTemplate(t, Nothing, Nothing)
        Own.Dispose()
        Own = New PlanningTemplate(t, Nothing, Nothing)
        Own.CustomIsSelected = False
        Do While Own.Levels.Count > 0
            Own.DefaultEditor_RemoveLevel(Own.Levels(0))
        Loop
        If DiveIsStarted Then DiveStartedTime = _started
    End Sub

#Region "XML"
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed

    Public Function CreateXmlNode(doc As XmlDocument, nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        Dim e = doc.CreateElement(nodename)
        e.AppendChild(Own.CreateXmlNode(doc, "Dived"))
        If Planning IsNot Nothing Then e.AppendChild(DirectCast(Planning, PlanningTemplate).CreateXmlNode(doc, "Planned"))
        If _started <> Nothing Then XmlUtilities.AppendChild(doc, e, _started, "Started")
        If _bottom <> Nothing Then XmlUtilities.AppendChild(doc, e, _bottom, "BottomReached")
        If _ascent <> Nothing Then XmlUtilities.AppendChild(doc, e, _ascent, "AscentStarted")
        If _surface <> Nothing Then XmlUtilities.AppendChild(doc, e, _surface, "SurfaceReached")
        XmlUtilities.AppendChild(doc, e, _maxDeltaP, "MaxDeltaP")
        Return e
    End Function

    Public Sub LoadFromXmlNode(n As XmlNode) Implements IXmlObject.LoadFromXmlNode
        Dim own As New PlanningTemplate(n?("Dived"))
        _XmlLoadingFailed = own.XmlLoadingFailed
        If _XmlLoadingFailed Then Return
        Me.Own = own
        If n("Planned") IsNot Nothing Then _Planning = New PlanningTemplate(n("Planned"))
        _started = XmlUtilities.LoadElement_Date(n, "Started")
        _bottom = XmlUtilities.LoadElement_Date(n, "BottomReached")
        _ascent = XmlUtilities.LoadElement_Date(n, "AscentStarted")
        _surface = XmlUtilities.LoadElement_Date(n, "SurfaceReached")
        _maxDeltaP = XmlUtilities.LoadElement_Double(n, "MaxDeltaP")
        If DiveIsStarted Then DiveStartedTime = _started
    End Sub
#End Region
End Class
