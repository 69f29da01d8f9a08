Imports System.Xml
Imports DecoLibrary
Imports DrabeTo

''' <summary>
''' Dives: a dive planned and saved, its live readings, its comments and its archived revisions,
''' through the program's own classes.
''' </summary>
Public Class DiveTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder. The folder is
    ''' created in the constructor and deleted with its contents in Dispose.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "drabeto-dive-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The program's hidden text table is not in the repository: its cache gets placeholder
        ' names, so that the element and property names read from it exist.
        HiddenTable.Fill()
        ' Config's constructor installs WPF resources, which Mono does not have: the readings take
        ' the settings object with its fields at their defaults, as before the start loads them.
        If A.AppState.GetAPP_Settings Is Nothing Then A.AppState.Settings = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Config)), Config)
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Dives are made without a diver, in project P1, numbered D 7, and planned on the USN table in
    ''' fsw.
    ''' </summary>
    Private Function NewDive(depth As Double, bottomtime As Double) As AxDive
        Dim d As New AxDive(Nothing, New DiveProject("P1"), _folder) With {.DiveNumberPrefix = "D", .DiveNumber = 7}
        d.Outline.ApplyNewPlanningTemplate(New PlanningTemplate(TableFamily.USN, DepthUnit.FSW, depth, bottomtime, 1))
        Return d
    End Function

    <Fact>
    Public Sub PlannedDive_HasTheScheduleOfItsTemplate()
        Dim d = NewDive(100, 40)

        Assert.True(New Dive_ViewModel(d).PlannedDive)
        Assert.Equal(100.0, d.Outline.FirstLevel.Depth)
        Assert.True(d.Outline.SelectedDecoSchedule.Decompression)
        Assert.NotEmpty(d.Outline.SelectedDecoSchedule.Steps)
    End Sub

    <Fact>
    Public Sub UnplannedDive_KeepsNoPlanning()
        Dim d = NewDive(60, 30)
        ' The unplanned dive keeps the table already selected and takes 32 % oxygen; the view
        ' model then no longer reports a planned dive.
        d.Outline.ApplyUnplannedDive(32, TableFamily.USN, DepthUnit.FSW, d.Outline.DecoTableManager.SelectedTable)

        Assert.False(New Dive_ViewModel(d).PlannedDive)
        Assert.Equal(32.0, d.Outline.OxygenLevel)
    End Sub

    <Fact>
    Public Sub Dive_SavedAndLoaded_KeepsItsNumberPlanAndComments()
        Dim d = NewDive(60, 30)
        d.DiveComments.Add(New TimeStampedString("first", Nothing))
        d.BailoutValues.Add(New TimeStampedString("150", "bar"))

        ' The dive is written to a node of a fresh document and read back by the XmlNode
        ' constructor.
        Dim loaded As New AxDive(d.CreateXmlNode(New XmlDocument, "Dive"))

        Assert.False(loaded.XmlLoadingFailed)
        Assert.Equal(d.ID, loaded.ID)
        Assert.Equal("D", loaded.DiveNumberPrefix)
        Assert.Equal(7.0, loaded.DiveNumber)
        Assert.Equal("P1", loaded.Project.ProjectID)
        Assert.Equal(60.0, loaded.Outline.FirstLevel.Depth)
        Assert.True(New Dive_ViewModel(loaded).PlannedDive)
        Assert.Equal("first", loaded.DiveComments.Single.Value)
        Assert.Equal({"150", "bar"}, {loaded.BailoutValues.Single.Value, loaded.BailoutValues.Single.Value2})
        ' A Nothing node sets XmlLoadingFailed rather than throwing.
        Assert.True(New AxDive(CType(Nothing, XmlNode)).XmlLoadingFailed)
    End Sub

    <Fact>
    Public Sub CommentsAndBailoutValues_AddedOnThePage_ReachTheDive()
        Dim d = NewDive(60, 30)
        Dim page As New DiveSubPage_Comments_ViewModel(d, False)

        ' The command adds an empty comment view model, and setting its Value writes through to
        ' the dive's own list.
        page.AddDiveCommentCommand.Execute(Nothing)
        page.DiveCommentVMs.Single.Value = "tools down"

        Assert.Equal("tools down", d.DiveComments.Single.Value)

        ' A bailout value is stamped with the bailout pressure unit of the settings.
        page.AddBailoutCommand.Execute(Nothing)
        Assert.Equal(A.AppState.GetAPP_Settings.BailoutPressureUnit.ToString, d.BailoutValues.Single.Value2)
        ' The page's bailout view model holds the very string stored in the dive.
        Assert.Same(d.BailoutValues.Single.Value2, page.BailoutVMs.Single.Value2)

        ' Reopened, the page shows the dive's bailout value as a bailout, with its pressure.
        Dim reopened As New DiveSubPage_Comments_ViewModel(d, False)
        ' The reopened page builds its view models from the dive's stored values and still tells
        ' the bailout apart from a comment.
        Assert.True(reopened.BailoutVMs.Single.ShowPressure)
        Assert.False(reopened.BailoutVMs.Single.ShowText)

        ' A locked page keeps the text as it is.
        page.DescriptionLocked = True
        ' With the page locked, the edit does not reach the dive.
        page.DiveCommentVMs.Single.Value = "changed"
        Assert.Equal("tools down", d.DiveComments.Single.Value)
    End Sub

    <Fact>
    Public Sub LiveReadings_ReachTheDiveAndItsDataFile_AndBlankAfterTheTimeout()
        Dim d = NewDive(60, 30)
        Dim live = d.LiveMeasurements

        ' Each Add is one reading: it appends a line to the dive's data file and a point to the
        ' active series, as the counts below show.
        live.Add(2.0, 0, 1.0, 20)
        live.Add(2.5, 0, 1.0, 20)

        ' 1.5 bar above the surface is 1.5 x 32.6336 fsw; air (21 % O2) at that depth.
        Assert.Equal(48.9504, live.Depth, 4)
        Assert.Equal(0.21 * 2.5, live.CurrentPPO2, 6)
        ' At 21 % oxygen the equivalent air depth equals the depth, and the oxygen partial
        ' pressure is 0.21 × 2.5 bar.
        Assert.Equal(48.9504, live.CurrentEAD, 4)
        Assert.Equal(2, File.ReadAllLines(d.DiveDataFullPath).Length)
        Assert.Equal(2, live.ActiveSeries.Points.Count)

        ' Checked at once, the reading is still fresh. After 2.1 s without readings the depth
        ' becomes NaN, so the timeout is shorter than that wait.
        live.CheckTimeout()
        Assert.False(Double.IsNaN(live.Depth))
        Threading.Thread.Sleep(2100)
        live.CheckTimeout()
        Assert.True(Double.IsNaN(live.Depth))
    End Sub

    <Fact>
    Public Sub ProjectPage_Closed_PushesTheDescriptionIntoTheProjectAndTheActiveDives()
        ' The test swaps in its own project manager and active dives, and restores the shared
        ' AppState values in Finally so other tests see the originals.
        Dim oldProjects = A.AppState.Projects, oldDives = A.AppState.AtvDives
        Try
            Dim pm As New ProjectManager(New XmlFile_AxProjects(_folder))
            A.AppState.Projects = pm
            ' The project is added and made current, and the page below works on the current
            ' project.
            pm.SetCurrent(pm.AddProject(New AxProject("Pier", _folder, False, False), False))
            Dim dives As New ActiveDivesManager
            A.AppState.AtvDives = dives
            Dim running = dives.NewDive(NewDive(60, 30))

            ' UpdatePage loads the current project into TempProject, and the edit made there
            ' reaches the project and the running dive when ClosePage runs.
            Dim page As New DivePage_Project_ViewModel(Nothing)
            page.UpdatePage()
            page.ProjectDescriptionVM.TempProject.ProjectDescription = "Pier repair"
            page.ClosePage()

            Assert.Equal("Pier repair", pm.MyProject.DiveProject.ProjectDescription)
            Assert.Equal("Pier repair", running.Dive.Project.ProjectDescription)
            ' The running dive is removed so it does not stay among the active dives.
            dives.Remove(running)
        Finally
            A.AppState.Projects = oldProjects
            A.AppState.AtvDives = oldDives
        End Try
    End Sub

    <Fact>
    Public Sub ArchivedDive_RevisionsAddedUpdatedAndDeleted_WithTheQuickReferenceList()
        Dim rev0 = NewDive(60, 30)
        Dim root As String = _folder & Path.DirectorySeparatorChar
        ' All revisions live in one file named after revision 0's ID, and the project's quick
        ' reference list holds the dive's header under that same ID.
        Dim dives As New XmlFile_AxDives(root & rev0.ID & DataStorageLibrary.XmlFileStorage.Extension, rev0.ID)
        Dim byProject As New XmlFile_AxDivesQuickRef(root, rev0.Project.ProjectID)
        Dim header As New AxDiveQuickRef(rev0)
        Assert.True(dives.Add(rev0, True))
        Assert.True(byProject.Add(header, True))

        ' The new revision gets its own ID, keeps revision 0's ID, and has revision number 1.
        Dim rev1 = rev0.NewRevision()
        rev1.Outline.ApplyNewPlanningTemplate(New PlanningTemplate(TableFamily.USN, DepthUnit.FSW, 100, 40, 1))
        Assert.True(dives.Add(rev1, True))
        ' The header takes revision 1's values and is updated in place, since it keeps revision
        ' 0's ID as its key.
        header.Update(rev1)
        Assert.True(byProject.Update(header))

        Dim archived As New ArchivedDive_ViewModel(byProject.GetSingle(rev0.ID), root, False)
        ' The archived view model finds the dive through the header and reads every revision from
        ' the dive's file.
        archived.Refresh_FullDive()
        Assert.Equal(2, archived.Revisions.Count)
        Assert.Equal(1, archived.LatestRevision.Data.RevNum)
        Assert.Equal(rev0.ID, archived.LatestRevision.Data.Rev0ID)
        Assert.Equal(header.RefText1, byProject.GetSingle(rev0.ID).RefText1)

        rev1.DiveComments.Add(New TimeStampedString("edited", Nothing))
        Assert.True(dives.Update(rev1))
        ' Refresh reads the revision again from the file, so the comment saved through Update
        ' appears.
        archived.LatestRevision.Refresh()
        Assert.Equal("edited", archived.LatestRevision.Data.DiveComments.Single.Value)

        ' Deleting revision 0 leaves revision 1 as the file's only reference.
        Assert.True(dives.Delete(rev0))
        Assert.Equal({rev1.ID}, dives.GetReferences().Select(Function(r) r.ID).ToArray())

        ' Clearing the loaded revisions clears their count too.
        archived.DeleteAll()
        Assert.Equal(ShA.NA, archived.RevisionsCountStr)
    End Sub

    ''' <summary>
    ''' Thresholds and actions as the settings give them (Config's field defaults are not set on
    ''' the settings object the tests hold).
    ''' </summary>
    Private Shared Sub SetThresholds(started As DiveThresholdActions, bottom As DiveThresholdActions, left As DiveThresholdActions, surface As DiveThresholdActions)
        ' Thresholds are in bar: dive start at 0.15, bottom reached at 0.1, bottom left at 0.2 and
        ' surface at 0.1. The readings in the tests below are chosen against these numbers.
        Dim cfg = A.AppState.GetAPP_Settings
        cfg.DiveStartedThreshold_Bar = 0.15 : cfg.DiveStartedAction = started
        cfg.BottomReachedThreshold_Bar = 0.1 : cfg.BottomReachedAction = bottom
        cfg.BottomLeftThreshold_Bar = 0.2 : cfg.BottomLeftAction = left
        cfg.SurfaceReachedThreshold_Bar = 0.1 : cfg.SurfaceReachedAction = surface
    End Sub

    <Fact>
    Public Async Function ActiveDive_FedByItsDepthMeter_MovesThroughItsStages() As Task
        SensorsTests.DefaultSettings()
        Dim auto = DiveThresholdActions.AutomaticAction
        SetThresholds(auto, auto, auto, auto)
        Dim running As New Dive_Active_ViewModel(NewDive(60, 30))
        Dim outline = running.Dive.Outline
        Dim menu As New SensorsMenu_ViewModel
        Using peer As New KellerPeer(5, 1.0F, 12.0F)
            ' The peer answers on a local port, and the virtual port and the depth meter at
            ' address 5 are added through the sensor pages.
            Assert.True(menu.Pages.OfType(Of SensorsPage_VirtualPorts_ViewModel).Single.Add("127.0.0.1:" & peer.Port))
            Assert.True(menu.Pages.OfType(Of SensorsPage_Depthmeters_ViewModel).Single.Add("5"))
            ' The depth meter is picked on the active dives page, from the service's list.
            Dim dm = New DivePage_ActiveDives_ViewModel(Nothing).Depthmeters.Cast(Of Depthmeter_ViewModel).Single(Function(d) d.DeviceAddress = "5")
            Try
                ' With a surface reference of 1.0 bar, the differential pressure is the peer's
                ' pressure minus 1.0. 3.0 gives 2.0 bar, the maximum asserted below. 2.5 is 0.5
                ' bar above the deepest, past the 0.2 bottom-left threshold. 1.05 leaves 0.05,
                ' under the 0.1 surface threshold.
                dm.DepthMeter.SurfaceReference = 1.0
                running.Depthmeter = dm.DepthMeter
                Assert.True(Await WaitFor(Function() running.Dive.LiveMeasurements.DifferencialPressure = 0))
                Assert.Equal(DecoStatus.Stage0_dive_not_started, outline.DiveStatus)
                peer.Pressure = 3.0F
                Assert.True(Await WaitFor(Function() outline.DiveStatus = DecoStatus.Stage2_bottom_is_reached))
                peer.Pressure = 2.5F
                Assert.True(Await WaitFor(Function() outline.DiveStatus = DecoStatus.Stage3_dive_is_finished))
                peer.Pressure = 1.05F
                Assert.True(Await WaitFor(Function() outline.DiveStatus = DecoStatus.Stage4_surface_is_reached))

                Assert.Equal(2.0, outline.MaxWaterDeltaP, 6)
                Assert.True(outline.DiveStartedTime < outline.BottomReachedTime)
                Assert.True(outline.BottomReachedTime < outline.AscentStartedTime)
                Assert.True(outline.AscentStartedTime < outline.SurfaceReachedTime)
            Finally
                ' Cleanup undoes the setup: the dive is disposed, then the depth meter and the
                ' sensor hub are removed, before Using disposes the peer.
                running.Dispose()
                menu.Pages.OfType(Of SensorsPage_Depthmeters_ViewModel).Single.RemoveItem(dm)
                SM_RemoveSensorHub("127.0.0.1:" & peer.Port)
            End Try
        End Using
    End Function

    <Fact>
    Public Sub ThresholdAlarms_NotifyWaitsForTheSupervisor_DoNothingLeavesTheStage()
        SetThresholds(DiveThresholdActions.Notify, DiveThresholdActions.Notify, DiveThresholdActions.Notify, DiveThresholdActions.DoNothing)
        Dim running As New Dive_Active_ViewModel(NewDive(60, 30))
        Dim outline = running.Dive.Outline
        Dim alarms = running.Alarms.Alarms
        Dim t0 As New Date(2026, 3, 2, 9, 0, 0)
        Try
            ' 0.5 bar is above the 0.15 dive-start threshold, so the first alarm triggers, and the
            ' second cannot be confirmed before the first.
            running.Alarms.NewReading(0.0, t0)
            running.Alarms.NewReading(0.5, t0.AddMinutes(1))
            ' Triggered, the stage waits for the supervisor; confirmed, it takes the reading's time.
            Assert.Equal(DiveAlarmStatus.Triggered, alarms(0).Status)
            Assert.Equal(DecoStatus.Stage0_dive_not_started, outline.DiveStatus)
            Assert.False(alarms(1).ConfirmCommand.CanExecute(Nothing))
            alarms(0).ConfirmCommand.Execute(Nothing)
            Assert.Equal(t0.AddMinutes(1), outline.DiveStartedTime)

            ' The bottom is reached when the descent stops; skipped, its time stays unset.
            running.Alarms.NewReading(2.0, t0.AddMinutes(3))
            Assert.Equal(DiveAlarmStatus.AwaitingTrigger, alarms(1).Status)
            running.Alarms.NewReading(2.0, t0.AddMinutes(4))
            alarms(1).SkipCommand.Execute(Nothing)
            Assert.Equal(DiveAlarmStatus.Skipped, alarms(1).Status)
            Assert.Equal(Nothing, outline.BottomReachedTime)

            ' The bottom is left once the reading is the threshold above the deepest.
            running.Alarms.NewReading(1.9, t0.AddMinutes(30))
            Assert.Equal(DiveAlarmStatus.AwaitingTrigger, alarms(2).Status)
            running.Alarms.NewReading(1.7, t0.AddMinutes(31))
            alarms(2).ConfirmCommand.Execute(Nothing)
            Assert.Equal(t0.AddMinutes(31), outline.AscentStartedTime)

            ' 0.05 bar is under the surface threshold, but with DoNothing that alarm is disabled
            ' and the dive stays at stage 3.
            running.Alarms.NewReading(0.05, t0.AddMinutes(40))
            Assert.Equal(DiveAlarmStatus.Disabled, alarms(3).Status)
            Assert.Equal(DecoStatus.Stage3_dive_is_finished, outline.DiveStatus)
            Assert.Equal(2.0, outline.MaxWaterDeltaP)
        Finally
            running.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PresetAlarms_ShownInTheUnit_AreKeptInTheSettings()
        SetThresholds(DiveThresholdActions.Notify, DiveThresholdActions.Notify, DiveThresholdActions.Notify, DiveThresholdActions.Notify)
        Dim presets As New DiveAlarms(False, DepthUnit.FSW)
        ' Presets in fsw show the 0.15 bar start threshold converted: 0.15 × BarToFSWConverter.
        Assert.Equal(0.15 * Core.BarToFSWConverter, presets.Alarms(0).Threshold, 6)

        presets.Alarms(0).Threshold = 10
        presets.Alarms(3).Action = DiveThresholdActions.AutomaticAction
        ' CloseAlarms writes the edits back in bar, so 10 fsw becomes 10 / BarToFSWConverter,
        ' while the untouched bottom threshold keeps its 0.1.
        presets.CloseAlarms()

        Assert.Equal(10 / Core.BarToFSWConverter, A.AppState.GetAPP_Settings.DiveStartedThreshold_Bar, 6)
        Assert.Equal(DiveThresholdActions.AutomaticAction, A.AppState.GetAPP_Settings.SurfaceReachedAction)
        Assert.Equal(0.1, A.AppState.GetAPP_Settings.BottomReachedThreshold_Bar)
    End Sub

    <Fact>
    Public Sub NewDiveFromTheLastPlanning_StartsUnstarted_WithTheDiversResidualTime()
        Dim dives As New ActiveDivesManager
        Dim diver As New AxEmployee
        Dim first = NewDive(120, 35)
        ' The dive planning page records the planning it applies (SaveToDive); the dive then runs.
        dives.LastPlanning = first.Outline.Planning
        ' The first dive has 35 minutes of bottom time at 120 fsw, from 94 to 59 minutes ago,
        ' followed by 50 minutes at the surface.
        first.Outline.DiveStartedTime = Now.AddMinutes(-94)
        first.Outline.MaxWaterDeltaP = 120 / Core.BarToFSWConverter
        first.Outline.AscentStartedTime = Now.AddMinutes(-59)
        first.Outline.SurfaceReachedTime = Now.AddMinutes(-50)
        ' The diver takes the repetitive and risk data from this dive, and both feed the next
        ' dive's template below.
        diver.SetValuesFrom(first)

        ' The diver's next dive, as the active dives page makes it with PlanningOverwriteWithLast on.
        Dim second As New AxDive(diver, New DiveProject("P1"), _folder)
        ' The new template keeps the first level's 120 fsw and 35 minutes, has no start time, and
        ' is repetitive from the diver's data.
        second.Outline.ApplyNewPlanningTemplate(New PlanningTemplate(dives.LastPlanning, diver.GetRepetitiveDiveData, diver.GetDiverRiskFactorData))

        Assert.False(second.Outline.DiveIsStarted)
        Assert.Equal(Nothing, second.Outline.Planning.StartTime)
        Assert.Equal(120.0, second.Outline.FirstLevel.Depth)
        Assert.Equal(35.0, second.Outline.FirstLevel.TargetTime)
        Assert.True(second.Outline.Planning.ScheduleEditor.ModRepetitive.IsRepetitiveActive)
        ' On the planning page's copy of the dive, a risk factor entered computes the schedule again.
        Dim row = second.Outline.SelectedDecoSchedule
        ' A copy made without repetitive or risk data, with the diver's sedentary flag set, must
        ' give the same row and group as the dive's own schedule.
        Dim copy As New PlanningTemplate(second.Outline.Planning, Nothing, Nothing)
        copy.ScheduleEditor.ModRiskFactors.Sedentary = diver.Sedentary
        Dim again = copy.SelectedDecoSchedule
        Assert.Equal((row.TableDepth, row.TableBottomTime, row.RepetitionGroup), (again.TableDepth, again.TableBottomTime, again.RepetitionGroup))
    End Sub

End Class
