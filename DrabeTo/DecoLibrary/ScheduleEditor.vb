''' <summary>
''' What the program knows of a diver's last dive.
''' </summary>
Public Class RepetitiveDiveData
    Public Property LastSurfaceReached As Date
    Public Property LastGroup As String
    Public Property LastBottomTime As Double
    ''' <summary>
    ''' The greatest pressure difference to the surface (bar) of the last dive.
    ''' </summary>
    Public Property LastDeltaP As Double
End Class

Public Class DiverRiskFactorData
    Public Property AgeOver50 As Boolean
    Public Property BmiOver30 As Boolean
    Public Property Sedentary As Boolean
End Class

''' <summary>
''' Risk factors of the diver and the dive. Each of heavy work, cold, a BMI over 30, an age over 50
''' and a sedentary diver moves the schedule one bottom time further.
''' </summary>
Public Class ScheduleModifier_RiskFactors
    Inherits ObservableObject

    Public Event Changed As EventHandler

    Private _workload As Workloads
    Private _thermal As ThermalComforts
    Private _bmi, _age, _sedentary As Boolean

    Public Property Workload As Workloads
        Get
            Return _workload
        End Get
        Set(value As Workloads)
            _workload = value
            Raise(NameOf(Workload))
        End Set
    End Property
    Public Property ThermalComfort As ThermalComforts
        Get
            Return _thermal
        End Get
        Set(value As ThermalComforts)
            _thermal = value
            Raise(NameOf(ThermalComfort))
        End Set
    End Property
    Public Property BMIOver30 As Boolean
        Get
            Return _bmi
        End Get
        Set(value As Boolean)
            _bmi = value
            Raise(NameOf(BMIOver30))
        End Set
    End Property
    Public Property AgeOver50 As Boolean
        Get
            Return _age
        End Get
        Set(value As Boolean)
            _age = value
            Raise(NameOf(AgeOver50))
        End Set
    End Property
    Public Property Sedentary As Boolean
        Get
            Return _sedentary
        End Get
        Set(value As Boolean)
            _sedentary = value
            Raise(NameOf(Sedentary))
        End Set
    End Property

    Friend ReadOnly Property Increments As Integer
        Get
            Return If(_workload = Workloads.Heavy, 1, 0) + If(_thermal = ThermalComforts.Cold, 1, 0) +
                If(_bmi, 1, 0) + If(_age, 1, 0) + If(_sedentary, 1, 0)
        End Get
    End Property

    Private Sub Raise(name As String)
        NotifyPropertyChanged(name)
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub
End Class

''' <summary>
''' A dive after an earlier one. FromData takes the diver's last dive (Data), Custom what the user
''' enters (CustomData). The group of the last dive falls with the surface interval; its residual
''' time at the new depth is added to the bottom time. Within 10 minutes of surfacing the two dives
''' count as one: bottom times add up and the deeper depth counts.
''' </summary>
Public Class ScheduleModifier_Repetitive
    Inherits ObservableObject

    Public Event Changed As EventHandler

    Private _source As RepetitiveDataSource
    Public Property DataSource As RepetitiveDataSource
        Get
            Return _source
        End Get
        Set(value As RepetitiveDataSource)
            _source = value
            NotifyPropertyChanged(NameOf(DataSource))
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Private _data As RepetitiveDiveData
    Public Property Data As RepetitiveDiveData
        Get
            Return _data
        End Get
        Set(value As RepetitiveDiveData)
            _data = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Private _custom As New RepetitiveDiveData
    Public Property CustomData As RepetitiveDiveData
        Get
            Return _custom
        End Get
        Set(value As RepetitiveDiveData)
            _custom = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property
    ''' <summary>
    ''' The last dive's group as the user enters it.
    ''' </summary>
    Public Property CustomGroup As String
        Get
            Return _custom.LastGroup
        End Get
        Set(value As String)
            _custom.LastGroup = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property
    ''' <summary>
    ''' When the last dive reached the surface, as the user enters it.
    ''' </summary>
    Public Property CustomSurfaceReached As Date
        Get
            Return _custom.LastSurfaceReached
        End Get
        Set(value As Date)
            _custom.LastSurfaceReached = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property IsRepetitiveActive As Boolean
    Public ReadOnly Property LD_AdjustedGroup As String = ""
    Public ReadOnly Property EffectiveBottomTime As Double
    Friend ReadOnly Property EffectiveDepth As Double

    Friend Sub Compute(table As DecoTable, depth As Double, bottomtime As Double, unit As DepthUnit, atTime As Date)
        _IsRepetitiveActive = False
        _LD_AdjustedGroup = ""
        _EffectiveBottomTime = bottomtime
        _EffectiveDepth = depth
        Dim d = If(_source = RepetitiveDataSource.Custom, _custom, _data)
        If table IsNot Nothing AndAlso d IsNot Nothing AndAlso Not String.IsNullOrEmpty(d.LastGroup) AndAlso d.LastSurfaceReached <> Nothing Then
            Dim interval As Double = atTime.Subtract(d.LastSurfaceReached).TotalMinutes
            If interval >= 0 AndAlso interval < 10 Then
                _IsRepetitiveActive = True
                _LD_AdjustedGroup = d.LastGroup
                _EffectiveBottomTime = bottomtime + d.LastBottomTime
                _EffectiveDepth = Math.Max(depth, DecoConversionUtilities.BarToDepth(d.LastDeltaP, unit))
            ElseIf interval >= 10 Then
                _LD_AdjustedGroup = table.AdjustGroup(d.LastGroup, interval)
                If _LD_AdjustedGroup <> "" Then
                    _IsRepetitiveActive = True
                    _EffectiveBottomTime = bottomtime + table.Residual(_LD_AdjustedGroup, depth)
                End If
            End If
        End If
        NotifyPropertyChanged(String.Empty)
    End Sub
End Class

''' <summary>
''' The default schedule of a planning: the depth (the equivalent air depth for nitrox) and the
''' bottom time (with the residual time of a repetitive dive) rounded up to the next table row,
''' moved by the risk factors, the levels of a multi-level dive, and the penalty of a slower ascent.
''' </summary>
Public Class ScheduleEditor
    Inherits ObservableObject

    Public Event ScheduleComputed As EventHandler

    Private ReadOnly _owner As Planning

    Friend Sub New(owner As Planning)
        _owner = owner
        AddHandler ModRepetitive.Changed, AddressOf Modifier_Changed
        AddHandler ModRiskFactors.Changed, AddressOf Modifier_Changed
    End Sub

    Public ReadOnly Property ModRepetitive As New ScheduleModifier_Repetitive
    Public ReadOnly Property ModRiskFactors As New ScheduleModifier_RiskFactors

    Public ReadOnly Property DecoSchedule As DecoSchedule = DecoSchedule.NoTable
    Public ReadOnly Property FirstLevelSchedule As DecoSchedule = DecoSchedule.NoTable
    Public ReadOnly Property SlowAscentPenality As Double
    Public ReadOnly Property MultiLevelDive_IsValid As Boolean
    Public ReadOnly Property MultiLevelDive_ValidLevels As New List(Of MultiLevel)
    Public ReadOnly Property ArchivedTableWarning As Boolean

    Public ReadOnly Property AdditionalBottomTimeIncrements As Integer
        Get
            Return ModRiskFactors.Increments
        End Get
    End Property

    Private _ascentSpeed As Double = Double.NaN
    ''' <summary>
    ''' The ascent speed the diver will keep; the family's water ascent speed until one is set.
    ''' </summary>
    Public Property CustomAscentSpeedValue As Double
        Get
            If Double.IsNaN(_ascentSpeed) Then Return _owner.DecoTableManager.FamilyDetail.WaterAscentSpeed
            Return _ascentSpeed
        End Get
        Set(value As Double)
            _ascentSpeed = value
            Compute()
        End Set
    End Property
    Friend ReadOnly Property AscentSpeedIsSet As Boolean
        Get
            Return Not Double.IsNaN(_ascentSpeed)
        End Get
    End Property

    Public Sub UpdateArchivedTableWarning()
        Dim t = _owner.DecoTableManager.Table
        _ArchivedTableWarning = t IsNot Nothing AndAlso t.Archived
        NotifyPropertyChanged(NameOf(ArchivedTableWarning))
    End Sub

    Private Sub Modifier_Changed(sender As Object, e As EventArgs)
        Compute()
    End Sub

    Friend Sub Compute()
        Dim tm = _owner.DecoTableManager
        Dim fd = tm.FamilyDetail
        Dim table = tm.Table
        Dim o2 = _owner.OxygenLevel
        Dim gas = _owner.GasName
        Dim first = _owner.FirstLevel
        Dim incr = AdditionalBottomTimeIncrements

        ' Levels: each one shallower than the one before, with a time; a dive with other levels is
        ' no valid multi-level dive.
        MultiLevelDive_ValidLevels.Clear()
        Dim prev = first
        For Each l In _owner.Levels
            If l.Depth >= prev.Depth OrElse l.Depth <= 0 OrElse l.TargetTime <= 0 Then Exit For
            MultiLevelDive_ValidLevels.Add(l)
            prev = l
        Next
        For Each l In {first}.Concat(_owner.Levels)
            l.DescentTime = 0
            l.MoveToNextTime = 0
            l.RepetitionGroup = ""
            l.PartialPressureOxygen = DecoConversionUtilities.GetPartialPressureOxygen(l.Depth, o2, fd.DepthUnit)
            l.EquivalentAirDepth = DecoConversionUtilities.GetEquivalentAirDepth(l.Depth, o2, fd.DepthUnit)
        Next
        first.DescentTime = first.Depth / fd.DescentSpeed
        first.WorkTime = Math.Max(0, first.TargetTime - first.DescentTime)
        prev = first
        For Each l In MultiLevelDive_ValidLevels
            prev.MoveToNextTime = (prev.Depth - l.Depth) / fd.WaterAscentSpeed
            l.WorkTime = l.TargetTime
            prev = l
        Next

        Dim ld As Double = TableDepthOf(first)
        ModRepetitive.Compute(table, ld, first.TargetTime, fd.DepthUnit, _owner.StartOrNow)
        If table Is Nothing Then
            _FirstLevelSchedule = DecoSchedule.NoTable
        Else
            _FirstLevelSchedule = table.Lookup(ModRepetitive.EffectiveDepth, ModRepetitive.EffectiveBottomTime, incr, gas, fd.WaterAscentSpeed)
        End If
        first.RepetitionGroup = _FirstLevelSchedule.RepetitionGroup
        Dim result = _FirstLevelSchedule

        ' Multi-level: the group reached at each level gives its residual time at the next one.
        _MultiLevelDive_IsValid = False
        If table IsNot Nothing AndAlso _owner.Levels.Count > 0 Then
            Dim valid = Not _FirstLevelSchedule.Decompression AndAlso MultiLevelDive_ValidLevels.Count = _owner.Levels.Count
            For Each l In MultiLevelDive_ValidLevels
                If Not valid Then Exit For
                Dim s = table.Lookup(TableDepthOf(l), table.Residual(prevGroup(l, first), TableDepthOf(l)) + l.TargetTime, incr, gas, fd.WaterAscentSpeed)
                l.RepetitionGroup = s.RepetitionGroup
                valid = Not s.Decompression
                result = s
            Next
            _MultiLevelDive_IsValid = valid
            If Not valid Then
                ' As one level at the greatest depth for the whole time.
                result = table.Lookup(Math.Max(ModRepetitive.EffectiveDepth, _owner.Levels.Max(Function(l) TableDepthOf(l))),
                                      ModRepetitive.EffectiveBottomTime + _owner.Levels.Sum(Function(l) l.TargetTime), incr, gas, fd.WaterAscentSpeed)
            End If
        End If

        ' A slower ascent than the table's: the extra minutes to the first stop go onto that stop.
        Dim from As Double = If(_MultiLevelDive_IsValid, MultiLevelDive_ValidLevels.Last.Depth, first.Depth)
        Dim stopDepth As Double = 0
        Dim firstStop = result.Steps.FirstOrDefault(Function(s) s.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP)))
        If firstStop IsNot Nothing Then stopDepth = firstStop.Depth
        Dim speed = CustomAscentSpeedValue
        If speed > 0 Then
            _SlowAscentPenality = Math.Max(0, (from - stopDepth) / speed - (from - stopDepth) / fd.WaterAscentSpeed)
        Else
            _SlowAscentPenality = Double.NaN
        End If
        If firstStop IsNot Nothing AndAlso Not Double.IsNaN(_SlowAscentPenality) Then firstStop.SlowAscentPenality = _SlowAscentPenality

        _DecoSchedule = result
        For Each l In {first}.Concat(_owner.Levels)
            l.Refresh()
        Next
        UpdateArchivedTableWarning()
        NotifyPropertyChanged(String.Empty)
        RaiseEvent ScheduleComputed(Me, EventArgs.Empty)
    End Sub

    Private Function prevGroup(l As MultiLevel, first As MultiLevel) As String
        Dim i = MultiLevelDive_ValidLevels.IndexOf(l)
        Return If(i = 0, first.RepetitionGroup, MultiLevelDive_ValidLevels(i - 1).RepetitionGroup)
    End Function

    ''' <summary>
    ''' The depth the table is read at: the equivalent air depth for nitrox.
    ''' </summary>
    Private Function TableDepthOf(l As MultiLevel) As Double
        If _owner.OxygenLevel = 21 Then Return l.Depth
        Return Math.Max(0, l.EquivalentAirDepth)
    End Function
End Class

''' <summary>
''' A table row picked by hand: an index into the table's depths and one into that depth's
''' bottom times.
''' </summary>
Public Class CustomScheduleEditor
    Inherits ObservableObject

    Public Event ScheduleComputed As EventHandler

    Private ReadOnly _owner As Planning

    Friend Sub New(owner As Planning)
        _owner = owner
    End Sub

    Private _depthIndex As Integer
    Public Property CustomDepthIndex As Integer
        Get
            Return _depthIndex
        End Get
        Set(value As Integer)
            _depthIndex = value
            Compute()
        End Set
    End Property

    Private _btIndex As Integer
    Public Property CustomBottomTimeIndex As Integer
        Get
            Return _btIndex
        End Get
        Set(value As Integer)
            _btIndex = value
            Compute()
        End Set
    End Property

    Public ReadOnly Property TableValue_Depths As New List(Of Double)
    Public ReadOnly Property TableValue_BottomTimes As New List(Of Double)
    Public ReadOnly Property DecoSchedule As DecoSchedule = DecoSchedule.NoTable

    ''' <summary>
    ''' Indexes are kept within the lists; the schedule is the picked row.
    ''' </summary>
    Friend Sub Compute()
        Dim t = _owner.DecoTableManager.Table
        TableValue_Depths.Clear()
        TableValue_BottomTimes.Clear()
        If t Is Nothing Then
            _depthIndex = 0
            _btIndex = 0
            _DecoSchedule = DecoSchedule.NoTable
        Else
            TableValue_Depths.AddRange(t.Depths)
            _depthIndex = Math.Max(0, Math.Min(_depthIndex, TableValue_Depths.Count - 1))
            Dim d = TableValue_Depths(_depthIndex)
            TableValue_BottomTimes.AddRange(t.Times(d))
            _btIndex = Math.Max(0, Math.Min(_btIndex, TableValue_BottomTimes.Count - 1))
            _DecoSchedule = t.Lookup(d, TableValue_BottomTimes(_btIndex), 0, _owner.GasName, _owner.DecoTableManager.FamilyDetail.WaterAscentSpeed)
        End If
        NotifyPropertyChanged(String.Empty)
        RaiseEvent ScheduleComputed(Me, EventArgs.Empty)
    End Sub
End Class
