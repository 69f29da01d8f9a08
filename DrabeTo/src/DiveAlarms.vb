Imports System.Windows.Input
Imports DecoLibrary

''' <summary>
''' The four threshold alarms of a dive, in the order of its stages: dive started, bottom reached,
''' bottom left, surface reached. Made from the settings; on the presets page they are the defaults
''' (CloseAlarms keeps them in the settings), an active dive holds its own and moves its outline
''' through the stages with its readings.
''' </summary>
Public Class DiveAlarms
    Inherits ObservableObject

    Public ReadOnly Property Alarms As New List(Of DiveAlarm)

    Private _showStatus As Boolean = True
    Public Property ShowStatus As Boolean
        Get
            Return _showStatus
        End Get
        Set(value As Boolean)
            _showStatus = value
            NotifyPropertyChanged(NameOf(ShowStatus))
        End Set
    End Property

    Private ReadOnly _outline As DiveOutline
    Private _last As Double = Double.NaN

    ''' <summary>
    ''' The thresholds are shown in unit. The alarms of an active dive await their threshold (those
    ''' whose action is DoNothing stay disabled) and set the stage times of outline.
    ''' </summary>
    Public Sub New(activedive As Boolean, unit As DepthUnit, Optional outline As DiveOutline = Nothing)
        _outline = outline
        Dim cfg As Config = A.AppState.GetAPP_Settings
        Alarms.Add(New DiveAlarm(Me, DecoStatus.Stage1_dive_is_started, cfg.DiveStartedAction, cfg.DiveStartedThreshold_Bar, unit, activedive))
        Alarms.Add(New DiveAlarm(Me, DecoStatus.Stage2_bottom_is_reached, cfg.BottomReachedAction, cfg.BottomReachedThreshold_Bar, unit, activedive))
        Alarms.Add(New DiveAlarm(Me, DecoStatus.Stage3_dive_is_finished, cfg.BottomLeftAction, cfg.BottomLeftThreshold_Bar, unit, activedive))
        Alarms.Add(New DiveAlarm(Me, DecoStatus.Stage4_surface_is_reached, cfg.SurfaceReachedAction, cfg.SurfaceReachedThreshold_Bar, unit, activedive))
    End Sub

    ''' <summary>
    ''' Keeps the alarms' actions and thresholds in the settings.
    ''' </summary>
    Friend Sub CloseAlarms()
        Dim cfg As Config = A.AppState.GetAPP_Settings
        cfg.DiveStartedAction = Alarms(0).Action
        cfg.DiveStartedThreshold_Bar = Alarms(0).Threshold_Bar
        cfg.BottomReachedAction = Alarms(1).Action
        cfg.BottomReachedThreshold_Bar = Alarms(1).Threshold_Bar
        cfg.BottomLeftAction = Alarms(2).Action
        cfg.BottomLeftThreshold_Bar = Alarms(2).Threshold_Bar
        cfg.SurfaceReachedAction = Alarms(3).Action
        cfg.SurfaceReachedThreshold_Bar = Alarms(3).Threshold_Bar
    End Sub

    ''' <summary>
    ''' One reading of the dive's depth meter, as the water pressure above the surface (bar): the
    ''' outline keeps the largest, and each threshold is looked at once the one before it has been
    ''' crossed. The dive starts deeper than its threshold; the bottom is reached when the descent
    ''' stops within its threshold of the deepest reading; the bottom is left when the reading is its
    ''' threshold above the deepest; the surface is reached when the reading is within its threshold
    ''' of the surface.
    ''' </summary>
    Friend Sub NewReading(deltaP As Double, time As Date)
        If deltaP > _outline.MaxWaterDeltaP Then _outline.MaxWaterDeltaP = deltaP
        Dim max As Double = _outline.MaxWaterDeltaP
        For Each a As DiveAlarm In Alarms
            ' The loop stops at the first threshold not crossed, so those after it wait.
            If a.Crossed <> Nothing Then Continue For
            Dim crossed As Boolean
            Select Case a.Stage
                Case DecoStatus.Stage1_dive_is_started : crossed = deltaP >= a.Threshold_Bar
                Case DecoStatus.Stage2_bottom_is_reached : crossed = deltaP <= _last AndAlso deltaP >= max - a.Threshold_Bar
                Case DecoStatus.Stage3_dive_is_finished : crossed = deltaP <= max - a.Threshold_Bar
                Case Else : crossed = deltaP <= a.Threshold_Bar
            End Select
            If Not crossed Then Exit For
            a.Cross(time)
        Next
        _last = deltaP
    End Sub

    ''' <summary>
    ''' Sets the outline's time of the stage.
    ''' </summary>
    Friend Sub SetStageTime(stage As DecoStatus, time As Date)
        Select Case stage
            Case DecoStatus.Stage1_dive_is_started : _outline.DiveStartedTime = time
            Case DecoStatus.Stage2_bottom_is_reached : _outline.BottomReachedTime = time
            Case DecoStatus.Stage3_dive_is_finished : _outline.AscentStartedTime = time
            Case Else : _outline.SurfaceReachedTime = time
        End Select
    End Sub
End Class

''' <summary>
''' One threshold alarm: the stage it leads to, the action its threshold takes and the threshold
''' (bar above the surface, shown in the depth unit). A Notify alarm whose threshold is crossed is
''' Triggered until the supervisor confirms it, which sets the stage's time to that of the reading,
''' or skips it.
''' </summary>
Public Class DiveAlarm
    Inherits ObservableObject

    Private ReadOnly _owner As DiveAlarms
    Private ReadOnly _unit As DepthUnit

    Public ReadOnly Property Stage As DecoStatus
    Public ReadOnly Property Actions As Array = [Enum].GetValues(GetType(DiveThresholdActions))
    Public Property Action As DiveThresholdActions
    Friend Property Threshold_Bar As Double
    ''' <summary>
    ''' The time of the reading that crossed the threshold.
    ''' </summary>
    Friend Property Crossed As Date

    Public Property Threshold As Double
        Get
            Return DecoConversionUtilities.BarToDepth(Threshold_Bar, _unit)
        End Get
        Set(value As Double)
            Threshold_Bar = value / DecoConversionUtilities.BarToDepthConverter(_unit)
            NotifyPropertyChanged(NameOf(Threshold))
        End Set
    End Property
    Public ReadOnly Property Unit As String
        Get
            Return DecoStringUtilities.GetDepthUnitStr(_unit)
        End Get
    End Property

    Private _status As DiveAlarmStatus
    Public Property Status As DiveAlarmStatus
        Get
            Return _status
        End Get
        Set(value As DiveAlarmStatus)
            _status = value
            NotifyPropertyChanged(NameOf(Status))
        End Set
    End Property

    Public ReadOnly Property ConfirmCommand As ICommand
    Public ReadOnly Property SkipCommand As ICommand

    Friend Sub New(owner As DiveAlarms, stage As DecoStatus, action As DiveThresholdActions, threshold_bar As Double, unit As DepthUnit, activedive As Boolean)
        _owner = owner
        _Stage = stage
        _Action = action
        _Threshold_Bar = threshold_bar
        _unit = unit
        _status = If(activedive AndAlso action <> DiveThresholdActions.DoNothing, DiveAlarmStatus.AwaitingTrigger, DiveAlarmStatus.Disabled)
        ConfirmCommand = New ConditionalCommand(Sub(p) Confirm(), Function(p) Status = DiveAlarmStatus.Triggered, Me, NameOf(Status))
        SkipCommand = New ConditionalCommand(Sub(p) Status = DiveAlarmStatus.Skipped, Function(p) Status = DiveAlarmStatus.Triggered, Me, NameOf(Status))
    End Sub

    ''' <summary>
    ''' The threshold is crossed: AutomaticAction sets the stage's time, Notify triggers the alarm,
    ''' DoNothing leaves the stage.
    ''' </summary>
    Friend Sub Cross(time As Date)
        Crossed = time
        Select Case Action
            Case DiveThresholdActions.AutomaticAction
                _owner.SetStageTime(Stage, time)
                Status = DiveAlarmStatus.Disabled
            Case DiveThresholdActions.Notify
                Status = DiveAlarmStatus.Triggered
        End Select
    End Sub

    Private Sub Confirm()
        _owner.SetStageTime(Stage, Crossed)
        Status = DiveAlarmStatus.Disabled
    End Sub
End Class
