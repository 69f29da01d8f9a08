''' <summary>
''' The planning jobs as the program runs them, on the USN family's table (fsw).
''' </summary>
Public Class PlanningTests

    ''' <summary>
    ''' Every plan here uses the USN family in fsw, and the oxygen level is set after construction.
    ''' Its default is 21 %, at which the equivalent air depth equals the real depth (see the 21 %
    ''' case in ConversionTests), so the table is read at the given depth.
    ''' </summary>
    Private Shared Function Plan(depth As Double, bottomtime As Double, Optional o2 As Double = 21) As PlanningTemplate
        Dim p As New PlanningTemplate(TableFamily.USN, DepthUnit.FSW, depth, bottomtime, 1)
        p.OxygenLevel = o2
        Return p
    End Function

    <Fact>
    Public Sub ScheduleForDepthAndBottomTime_HasStopsAndGroup()
        ' 60 fsw and 50 minutes are an exact row. Its no-decompression limit is 49 minutes, so 50
        ' minutes is one past it and the schedule needs decompression.
        Dim s = Plan(60, 50).SelectedDecoSchedule
        Assert.Equal(60, s.TableDepthVal)
        Assert.Equal(50, s.TableBottomTimeVal)
        Assert.Equal("F", s.RepetitionGroup)
        Assert.Equal(49, s.NoDLimit)
        Assert.True(s.Decompression)
        ' The ascent to the stop at the family's 30 fsw/min, then the stop.
        Assert.Equal({50.0 / 30, 1.0}, s.Steps.Select(Function(x) x.Time).ToArray)
        ' The stop at 10 fsw makes the first step 60 - 10 = 50 fsw of ascent, which takes 50/30 ≈
        ' 1.67 minutes.
        Assert.Equal(10, s.Steps(1).Depth)
        Assert.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP), s.Steps(1).Name.ToLower)
    End Sub

    <Fact>
    Public Sub DepthAndTimeBetweenRows_RoundUpToTheNextRow()
        ' 51 fsw rounds up to the 60 fsw row and 41 minutes rounds up to its next time, 49, which
        ' is the no-decompression limit seen above. At that limit the schedule has no
        ' decompression and no steps.
        Dim s = Plan(51, 41).SelectedDecoSchedule
        Assert.Equal(60, s.TableDepthVal)
        Assert.Equal(49, s.TableBottomTimeVal)
        Assert.False(s.Decompression)
        Assert.Empty(s.Steps)
    End Sub

    <Fact>
    Public Sub PastTheLastRow_IsOutsideTheTable()
        Dim deep = Plan(200, 10).SelectedDecoSchedule
        Assert.True(Double.IsPositiveInfinity(deep.TableDepthVal))
        Assert.Equal(Strings.Schedule_OutsideTable, deep.Name)
        ' Too long for the 60 fsw row: the depth row is kept and only the bottom time becomes
        ' infinite, while the schedule still counts as decompression.
        Dim longer = Plan(60, 400).SelectedDecoSchedule
        Assert.Equal(60, longer.TableDepthVal)
        Assert.True(Double.IsPositiveInfinity(longer.TableBottomTimeVal))
        Assert.True(longer.Decompression)
    End Sub

    <Fact>
    Public Sub NitroxIsLookedUpAtItsEquivalentAirDepth()
        ' 100 fsw on 32 % is about 81.5 fsw of air: the 90 fsw row.
        Dim p = Plan(100, 15, 32)
        Assert.Equal(90, p.SelectedDecoSchedule.TableDepthVal)
        Assert.Equal(15, p.SelectedDecoSchedule.TableBottomTimeVal)
        ' Oxygen partial pressure is the fraction times the absolute pressure at the real depth,
        ' not at the equivalent air depth: 0.32 × (100/32.6336 + 1) ≈ 0.32 × 4.064 ≈ 1.301 bar.
        Assert.Equal(0.32 * (100 / 32.6336 + 1), p.FirstLevel.PartialPressureOxygen, 6)
    End Sub

    <Fact>
    Public Sub RiskFactorsMoveToLongerBottomTimes()
        Dim p = Plan(60, 40)
        ' Heavy work and cold together count as two increments, which move the 40-minute plan onto
        ' the 50-minute row.
        p.ScheduleEditor.ModRiskFactors.Workload = Workloads.Heavy
        p.ScheduleEditor.ModRiskFactors.ThermalComfort = ThermalComforts.Cold
        Assert.Equal(2, p.ScheduleEditor.AdditionalBottomTimeIncrements)
        Assert.Equal(50, p.SelectedDecoSchedule.TableBottomTimeVal)
    End Sub

    <Fact>
    Public Sub SlowerAscentThanTheTable_IsAddedToTheFirstStop()
        Dim p = Plan(60, 50)
        p.ScheduleEditor.CustomAscentSpeedValue = 15
        ' 50 fsw to the stop: 50/15 instead of 50/30 minutes.
        Assert.Equal(50.0 / 15 - 50.0 / 30, p.ScheduleEditor.SlowAscentPenality, 6)
        Dim stopStep = p.SelectedDecoSchedule.Steps(1)
        ' The penalty is added to the stop step's total: 1 minute of stop + 3.333 - 1.667 = 2.667
        ' minutes.
        Assert.Equal(1 + 50.0 / 15 - 50.0 / 30, stopStep.TotalTime, 6)
        p.ScheduleEditor.CustomAscentSpeedValue = 60
        Assert.Equal(0, p.ScheduleEditor.SlowAscentPenality)
    End Sub

    <Fact>
    Public Sub RepetitiveDive_GroupFallsWithTheIntervalAndResidualTimeIsAdded()
        Dim p = Plan(60, 20)
        ' The previous dive's surfacing time is given relative to this start, so the surface
        ' intervals below are exactly 60 minutes, 5 minutes and 12 hours.
        p.StartTime = New Date(2026, 1, 1, 12, 0, 0)
        p.ScheduleEditor.ModRepetitive.Data = New RepetitiveDiveData With {.LastGroup = "F", .LastSurfaceReached = p.StartTime.AddMinutes(-60), .LastBottomTime = 30, .LastDeltaP = 1}
        Dim m = p.ScheduleEditor.ModRepetitive
        Assert.True(m.IsRepetitiveActive)
        Assert.Equal("E", m.LD_AdjustedGroup)
        ' E's residual time at 60 fsw is 42 minutes.
        Assert.Equal(62, m.EffectiveBottomTime)
        ' 20 planned minutes plus 42 residual minutes is 62, which rounds up to the 70-minute row.
        Assert.Equal(70, p.SelectedDecoSchedule.TableBottomTimeVal)

        ' Within 10 minutes both dives count as one, at the deeper depth.
        p.ScheduleEditor.ModRepetitive.Data = New RepetitiveDiveData With {.LastGroup = "F", .LastSurfaceReached = p.StartTime.AddMinutes(-5), .LastBottomTime = 30, .LastDeltaP = 80 / 32.6336}
        ' Inside that window the previous 30 minutes and the planned 20 add up to 50, and the
        ' previous dive's 80 fsw (80/32.6336 bar) is deeper than the planned 60 fsw.
        Assert.Equal(50, m.EffectiveBottomTime)
        Assert.Equal(80, p.SelectedDecoSchedule.TableDepthVal)

        ' Long after, the group has gone and the dive is not repetitive.
        p.ScheduleEditor.ModRepetitive.Data = New RepetitiveDiveData With {.LastGroup = "F", .LastSurfaceReached = p.StartTime.AddHours(-12), .LastBottomTime = 30}
        Assert.False(m.IsRepetitiveActive)
        Assert.Equal(20, p.SelectedDecoSchedule.TableBottomTimeVal)
    End Sub

    <Fact>
    Public Sub MultiLevelDive_TakesTheGroupOfEachLevelToTheNext()
        Dim p = Plan(60, 30)
        ' The added level is Levels(0); the planned 60/30 stays as the first level, outside
        ' Levels.
        p.DefaultEditor_AddLevel()
        p.Levels(0).Depth = 40
        p.Levels(0).TargetTime = 20
        Assert.True(p.ScheduleEditor.MultiLevelDive_IsValid)
        ' 60/30 gives D, D's residual at 40 fsw is 51: 71 minutes, the 40/80 row.
        Assert.Equal("D", p.FirstLevel.RepetitionGroup)
        Assert.Equal(40, p.SelectedDecoSchedule.TableDepthVal)
        Assert.Equal(80, p.SelectedDecoSchedule.TableBottomTimeVal)
        ' Total bottom time is the first level, plus 20 fsw of travel from 60 to 40 at 30 fsw/min
        ' (0.667 minutes), plus the second level.
        Assert.Equal(30 + 20 / 30.0 + 20, p.TotalBottomTime, 6)

        ' A level deeper than the one before: one level at the greatest depth for the whole time.
        p.Levels(0).Depth = 70
        Assert.False(p.ScheduleEditor.MultiLevelDive_IsValid)
        Assert.Equal(70, p.SelectedDecoSchedule.TableDepthVal)
        ' The two levels' 30 and 20 minutes are read as the 50-minute row at 70 fsw.
        Assert.Equal(50, p.SelectedDecoSchedule.TableBottomTimeVal)
    End Sub

    <Fact>
    Public Sub CustomEditor_PicksARowAndKeepsItsIndexesInTheTable()
        Dim p = Plan(60, 50)
        p.CustomIsSelected = True
        p.CustomEditor.CustomDepthIndex = 3
        ' An index past the end is clamped back to the last bottom time, so the selected schedule
        ' is that column's last row.
        p.CustomEditor.CustomBottomTimeIndex = 1000
        Assert.Equal(60, p.SelectedDecoSchedule.TableDepthVal)
        Assert.Equal(p.CustomEditor.TableValue_BottomTimes.Count - 1, p.CustomEditor.CustomBottomTimeIndex)
        Assert.Equal(p.CustomEditor.TableValue_BottomTimes.Last, p.SelectedDecoSchedule.TableBottomTimeVal)
    End Sub

    <Fact>
    Public Sub FamilyWithoutTable_HasTheDefaultUnitAndNoSchedule()
        Dim p As New PlanningTemplate(TableFamily.USN, DepthUnit.MSW, 20, 30, 1)
        ' The family's unit overrides the MSW passed to the constructor: USN reports fsw.
        Assert.Equal(DepthUnit.FSW, p.DecoTableManager.FamilyDetail.DepthUnit)
        ' A family with no table brings its own unit and ascent speed (9 msw/min) and the
        ' whole-table selection text. Its schedule is named for no table and has a NaN depth,
        ' unlike the infinite depth of a dive outside a table.
        p.DecoTableManager.Family = TableFamily.DCIEM_Air
        Assert.Equal(DepthUnit.MSW, p.DecoTableManager.FamilyDetail.DepthUnit)
        Assert.Equal(9, p.DecoTableManager.FamilyDetail.WaterAscentSpeed)
        Assert.Equal(Strings.Table_Entirely, p.DecoTableManager.SelectedTable)
        Assert.Equal(Strings.Schedule_NoTable, p.SelectedDecoSchedule.Name)
        Assert.True(Double.IsNaN(p.SelectedDecoSchedule.TableDepthVal))
    End Sub

    <Fact>
    Public Sub TemplateSavedAndLoadedBack()
        Dim p = Plan(60, 30, 32)
        p.RefName = "Inspection"
        p.DefaultEditor_AddLevel()
        p.ScheduleEditor.ModRiskFactors.Sedentary = True
        p.ScheduleEditor.ModRepetitive.DataSource = RepetitiveDataSource.Custom
        Dim doc As New XmlDocument
        ' The node is built from the template and passed straight to the loading constructor,
        ' without being saved.
        Dim n = p.CreateXmlNode(doc, "PlanningTemplate")

        Dim back As New PlanningTemplate(n)
        Assert.False(back.XmlLoadingFailed)
        Assert.Equal("Inspection", back.RefName)
        Assert.Equal(32, back.OxygenLevel)
        Assert.Equal(60, back.FirstLevelDepth)
        Assert.Equal(30, back.FirstLevelBottomTime)
        ' Only the added level is in Levels; the first level comes back through FirstLevelDepth
        ' and FirstLevelBottomTime.
        Assert.Single(back.Levels)
        Assert.True(back.ScheduleEditor.ModRiskFactors.Sedentary)
        Assert.Equal(RepetitiveDataSource.Custom, back.ScheduleEditor.ModRepetitive.DataSource)
        Assert.Equal(p.SelectedDecoSchedule.Name, back.SelectedDecoSchedule.Name)

        ' An element with no children fails to load and reports it through XmlLoadingFailed rather
        ' than by throwing.
        Assert.True(New PlanningTemplate(doc.CreateElement("PlanningTemplate")).XmlLoadingFailed)
    End Sub

    <Fact>
    Public Sub TemplateDisposedByItsPage_StillRecomputesWhenShownAgain()
        ' The settings' template: the options page disposes it when it closes, the next visit
        ' listens to it again and changes depth and bottom time.
        Dim p = Plan(60, 30)
        ' Disposed first, the template must still raise ScheduleComputed and recompute when the
        ' depth and bottom time change.
        p.Dispose()
        Dim computed As Integer = 0
        AddHandler p.ScheduleEditor.ScheduleComputed, Sub(s, e) computed += 1
        p.DefaultEditor_ChangeDepth(130)
        p.DefaultEditor_ChangeBT(50)
        Assert.True(computed > 0)
        Assert.Equal(130, p.SelectedDecoSchedule.TableDepthVal)
        Assert.Equal(50, p.SelectedDecoSchedule.TableBottomTimeVal)
    End Sub

    <Fact>
    Public Sub DiveOutline_SelectsTheScheduleOfTheDiveAsDived()
        Dim o As New DiveOutline
        o.ApplyNewPlanningTemplate(Plan(60, 30))
        Dim start As New Date(2026, 1, 1, 9, 0, 0)
        o.DiveStartedTime = start
        o.MaxWaterDeltaP = 65 / 32.6336
        Assert.Equal(30, o.SelectedDecoSchedule.TableBottomTimeVal)
        ' Once the ascent starts 45 minutes after the start, the dive is finished and the schedule
        ' is taken from the dive as dived: 65 fsw rounds up to 70 and 45 minutes rounds up to 50.
        o.AscentStartedTime = start.AddMinutes(45)
        Assert.Equal(DecoStatus.Stage3_dive_is_finished, o.DiveStatus)
        Assert.Equal(70, o.SelectedDecoSchedule.TableDepthVal)
        Assert.Equal(50, o.SelectedDecoSchedule.TableBottomTimeVal)
        Assert.Equal(45, o.TotalBottomTime, 6)
    End Sub
End Class

Public Class ConversionTests

    <Fact>
    Public Sub DepthFromPressure_InEachUnit()
        ' 3 bar gives 30 msw, so 10 msw per bar; in fsw each bar is 32.6336.
        Assert.Equal(30, DecoConversionUtilities.BarToDepth(3, DepthUnit.MSW), 6)
        Assert.Equal(3 * 32.6336, DecoConversionUtilities.BarToDepth(3, DepthUnit.FSW), 6)
    End Sub

    <Fact>
    Public Sub EquivalentAirDepthAndOxygenPartialPressure()
        ' The equivalent air depth scales the absolute depth by the nitrogen fractions: (30 + 10)
        ' × 0.68 / 0.79 - 10 ≈ 24.43 msw.
        Assert.Equal(40 * 0.68 / 0.79 - 10, DecoConversionUtilities.GetEquivalentAirDepth(30, 32, DepthUnit.MSW), 6)
        Assert.Equal(1.28, DecoConversionUtilities.GetPartialPressureOxygen(30, 32, DepthUnit.MSW), 6)
        Assert.Equal(30, DecoConversionUtilities.GetEquivalentAirDepth(30, 21, DepthUnit.MSW), 6)
    End Sub
End Class
