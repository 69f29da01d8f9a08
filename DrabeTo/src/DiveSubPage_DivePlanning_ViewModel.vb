' Backs a dive planning page with a PlanningTemplate, exposing its table manager, default schedule
' editor and custom editor to bindings, plus a family list filtered by licence flags. Whenever
' either editor raises ScheduleComputed, UpdateDive refreshes the planning and maximum series,
' re-zooms a Windows Forms chart hosted inside a WPF ContentPresenter, and rebuilds DiveSteps as
' timed, coloured step view models. Each constructor must assign MyPlanning before anything else,
' since nearly every property reads Planning. SaveToDive writes the edited template back into an
' existing dive, and CloseSubPage disposes the chart and the template and detaches the editor
' handlers.
Option Strict On
Imports DecoLibrary
Imports System.Windows.Forms.Integration
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports LicenseLibrary

''' <summary>
''' ISubPage's UpdatePage maps to UpdateDive, and both ClosePage and CloseSubPage end in the same
''' disposal path.
''' </summary>
Public Class DiveSubPage_DivePlanning_ViewModel
    Inherits ObservableObject
    Implements ISubPage

#Region "Fields"
    ''' <summary>
    ''' While this is Nothing, both step builders anchor their clock times at Now each time the list
    ''' is rebuilt.
    ''' </summary>
    Private Start_Time As Date
    ''' <summary>
    ''' Owns the chart shown through ChartObject. It receives the planning and maximum series in the
    ''' constructor, is re-zoomed by UpdateDive and is disposed in CloseSubPage.
    ''' </summary>
    Private Plotter As PlotLibrary.WinChart
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Builds the page around a caller's template. MyPlanning refers to that same object, so edits
    ''' and the final Dispose in CloseSubPage affect the caller's template directly.
    ''' </summary>
    Public Sub New(ByVal Planning As PlanningTemplate, ByVal genericdiver As Boolean)
        MyPlanning = Planning
        _Generic = genericdiver

        ' Default and custom planning are only offered for the table families before Saturation. For
        ' the others the type keeps its Unplanned default.
        If Planning.DecoTableManager.Family < TableFamily.Saturation Then
            If Planning.CustomIsSelected = True Then
                _DiveType = DiveTypes.Custom
            Else
                _DiveType = DiveTypes.DefaultPlanning
            End If
        End If

        ' The family list is built in a fixed order, one licence flag at a time. CFSTT is appended
        ' unconditionally, so Families is never empty and Families(0) below always exists.
        If LicenseLibrary.LicenseModule.LM_Unlocked_DCIEM = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_DCIEM_Air)
            Families.Add(DecoLibrary.Strings.Table_Family_DCIEM_Trimix)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_McDermott = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_McD_Trimix)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_MT92 = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_MT92)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_Norwegian = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_Norwegian)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_USN = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_USN_ExN2)
        End If

        If GVL.DecoSettings.EnableSaturation = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_Sat)
        End If
        Families.Add(DecoLibrary.Strings.Table_Family_CFSTT)

        ' If the template's family is not offered, it falls back to the first entry, and the
        ' setter writes that family into the table manager. For example, an MT92 template with no
        ' licences and saturation disabled leaves only CFSTT, so the template is switched to
        ' CFSTT. Assigning even an unchanged family still sets the chamber and saturation flags.
        If Families.Contains(DecoStringUtilities.GetTableFamilyStr(Planning.DecoTableManager.Family)) = True Then
            SelectedFamily = DecoStringUtilities.GetTableFamilyStr(Planning.DecoTableManager.Family)
        Else
            SelectedFamily = Families(0)
        End If

        ' The fields are written directly rather than through Default_NitroxDive, so the
        ' template's oxygen level is not rewritten here. Any level other than 21, such as 32,
        ' marks the dive as nitrox.
        NitroxO2Val = Planning.OxygenLevel
        If NitroxO2Val <> 21 Then Nitrox = True

        ' The names come from the enum's ToString values, in enum order.
        For Each tc As ThermalComforts In System.Enum.GetValues(GetType(ThermalComforts))
            ThermalComforts.Add(tc.ToString)
        Next

        Start_Time = Nothing

        ' The chart must be wrapped in a WindowsFormsHost before a WPF view can show it.
        ' ChartObject has to exist before UpdateDive runs, because UpdateDive calls UpdateLayout
        ' on it.
        Plotter = New PlotLibrary.WinChart(GVL.XL_Data.Chart, True)
        Plotter.AddSeries(Planning.Series_Planning, False, True)
        Plotter.AddSeries(Planning.Series_Max, False, True)
        Plotter.ZoomAuto()
        Dim wfh As WindowsFormsHost = New WindowsFormsHost
        wfh.Child = Plotter.Chart
        _ChartObject = New ContentPresenter
        Me.ChartObject.Content = wfh

        ' UpdateDive needs the chart created above. Load_Workloads then filters the workload list
        ' for the current table and may replace the stored workload.
        UpdateDive()
        Load_Workloads(SelectedTable)

        ' Removing before adding keeps this instance subscribed at most once per editor. Both the
        ' default and the custom editor are routed to the same handler.
        RemoveHandler DefaultEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
        AddHandler DefaultEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed

        RemoveHandler Planning.CustomEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
        AddHandler Planning.CustomEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
    End Sub
    ''' <summary>
    ''' The options page's form: a template page whose editor may be locked.
    ''' </summary>
    Public Sub New(ByVal Planning As PlanningTemplate, ByVal lock As Boolean, ByVal genericdiver As Boolean)
        Me.New(Planning, genericdiver)
        ' _Locked is set only after the chained constructor has finished, so anything read during
        ' that construction sees an unlocked editor.
        _Locked = lock
    End Sub
    ''' <summary>
    ''' Edits go to a PlanningTemplate built here from the dive's outline, either fresh or from its
    ''' stored planning. The dive itself changes only when SaveToDive runs.
    ''' </summary>
    Public Sub New(ByVal dvm As Dive_ViewModel, ByVal lock As Boolean)
        ExistingDiveVM = dvm

        If dvm.Dive.Outline.Planning Is Nothing Then
            MyPlanning = New PlanningTemplate(dvm.Dive.Outline)
        Else
            MyPlanning = New DecoLibrary.PlanningTemplate(dvm.Dive.Outline.Planning, Nothing, Nothing)
        End If

        ' Only a dive flagged as planned gets Default or Custom. Otherwise the type stays
        ' Unplanned even when the template holds a custom selection.
        If dvm.PlannedDive = True Then
            If Planning.DecoTableManager.Family < TableFamily.Saturation Then
                If Planning.CustomIsSelected = True Then
                    _DiveType = DiveTypes.Custom
                Else
                    _DiveType = DiveTypes.DefaultPlanning
                End If
            End If
        End If

        _Locked = lock
        ' A page opened on an existing dive never uses the generic-diver mode.
        _Generic = False

        If LicenseLibrary.LicenseModule.LM_Unlocked_DCIEM = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_DCIEM_Air)
            Families.Add(DecoLibrary.Strings.Table_Family_DCIEM_Trimix)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_McDermott = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_McD_Trimix)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_MT92 = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_MT92)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_Norwegian = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_Norwegian)
        End If

        If LicenseLibrary.LicenseModule.LM_Unlocked_USN = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_USN_ExN2)
        End If

        If GVL.DecoSettings.EnableSaturation = True Then
            Families.Add(DecoLibrary.Strings.Table_Family_Sat)
        End If
        Families.Add(DecoLibrary.Strings.Table_Family_CFSTT)

        ' Unlike the template constructor, an existing dive's family is appended to the list when
        ' it is not licensed. The dive therefore keeps its family instead of being switched to
        ' Families(0).
        Dim selectedfamily_string As String = DecoStringUtilities.GetTableFamilyStr(Planning.DecoTableManager.Family)
        If Not Families.Contains(selectedfamily_string) Then Families.Add(selectedfamily_string)

        SelectedFamily = selectedfamily_string

        NitroxO2Val = Planning.OxygenLevel
        If NitroxO2Val <> 21 Then Nitrox = True

        For Each tc As ThermalComforts In System.Enum.GetValues(GetType(ThermalComforts))
            ThermalComforts.Add(tc.ToString)
        Next

        Start_Time = Nothing

        Plotter = New PlotLibrary.WinChart(GVL.XL_Data.Chart, True)
        Plotter.AddSeries(Planning.Series_Planning, False, True)
        Plotter.AddSeries(Planning.Series_Max, False, True)
        Plotter.ZoomAuto()
        Dim wfh As WindowsFormsHost = New WindowsFormsHost
        wfh.Child = Plotter.Chart
        _ChartObject = New ContentPresenter
        Me.ChartObject.Content = wfh

        UpdateDive()
        Load_Workloads(SelectedTable)

        RemoveHandler DefaultEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
        AddHandler DefaultEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed

        RemoveHandler Planning.CustomEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
        AddHandler Planning.CustomEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
    End Sub
#End Region

#Region "Properties & Commands"
    ''' <summary>
    ''' Set only by the dive constructor. For template pages it stays Nothing, which makes
    ''' SaveToDive do nothing.
    ''' </summary>
    Private ExistingDiveVM As Dive_ViewModel

    ''' <summary>
    ''' Load_Workloads replaces this collection instead of clearing it, which is why it raises a
    ''' change notification for the property.
    ''' </summary>
    Public Property Workloads As New ObservableCollection(Of String)

    Private MyPlanning As PlanningTemplate
    Public ReadOnly Property Planning As PlanningTemplate
        Get
            Return MyPlanning
        End Get
    End Property

    Private _Locked As Boolean = False
    Public ReadOnly Property EditorLocked As Boolean
        Get
            Return _Locked
        End Get
    End Property

#Region "Global Settings"
    Public ReadOnly Property Families As New ObservableCollection(Of String)
    Public ReadOnly Property ThermalComforts As New ObservableCollection(Of String)
#End Region

    Public ReadOnly Property GenericDiver As Boolean
        Get
            Return _Generic
        End Get
    End Property
    ''' <summary>
    ''' Both constructor paths overwrite this default.
    ''' </summary>
    Private _Generic As Boolean = True

    ''' <summary>
    ''' UpdateDive clears and refills this list. Items are never edited in place.
    ''' </summary>
    Public ReadOnly Property DiveSteps As New ObservableCollection(Of DecoStep_ViewModel)

#Region "Chart"
    Private _ChartObject As ContentPresenter
    Public ReadOnly Property ChartObject As ContentPresenter
        Get
            Return _ChartObject
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The getter reads the table manager, not a field, so it always reflects the template's real
    ''' family, including after a fallback.
    ''' </summary>
    Public Property SelectedFamily As String
        Get
            Return DecoStringUtilities.GetTableFamilyStr(Planning.DecoTableManager.Family)
        End Get
        Set(value As String)
            ' The table manager is only written when the new family differs from the current one.
            Dim newFamily As TableFamily = DecoStringUtilities.GetTableFamily(value)

            _ChamberDive = (value.Equals(DecoLibrary.Strings.Table_Family_CFSTT))
            NotifyPropertyChanged(NameOf(IsChamberDive))

            ' These flags are recomputed from the string on every assignment, even when the family
            ' does not change.
            _SaturationDive = (value.Equals(DecoLibrary.Strings.Table_Family_Sat))
            NotifyPropertyChanged(NameOf(IsSaturationDive))

            ' The table, table manager and editor all depend on the family, so their bindings are
            ' refreshed only when it actually changes.
            If Planning.DecoTableManager.Family <> newFamily Then
                Planning.DecoTableManager.Family = newFamily

                NotifyPropertyChanged(NameOf(SelectedTable))
                NotifyPropertyChanged(NameOf(DecoTableManager))
                NotifyPropertyChanged(NameOf(DefaultEditor))
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter skips everything when the table is unchanged. Otherwise it reloads workloads for
    ''' the new table, which may remap the stored workload, and then refreshes the editor's
    ''' archived-table warning.
    ''' </summary>
    Public Property SelectedTable As String
        Get
            Return Planning.DecoTableManager.SelectedTable
        End Get
        Set(value As String)
            If Planning.DecoTableManager.SelectedTable <> value Then
                Planning.DecoTableManager.SelectedTable = value

                Load_Workloads(value)

                NotifyPropertyChanged(NameOf(DecoTableManager))

                DefaultEditor.UpdateArchivedTableWarning()
            End If
        End Set
    End Property

    Public ReadOnly Property DecoTableManager As DecoTableManager
        Get
            Return Planning.DecoTableManager
        End Get
    End Property

    Private _ChamberDive As Boolean
    Public ReadOnly Property IsChamberDive As Boolean
        Get
            Return _ChamberDive
        End Get
    End Property
    Private _SaturationDive As Boolean
    Public ReadOnly Property IsSaturationDive As Boolean
        Get
            Return _SaturationDive
        End Get
    End Property

    ''' <summary>
    ''' Unplanned is the starting value, and constructors only raise it for families before
    ''' Saturation.
    ''' </summary>
    Private _DiveType As DiveTypes = DiveTypes.Unplanned
    Public Property DiveType As DiveTypes
        Get
            Return _DiveType
        End Get
        Set(ByVal value As DecoLibrary.DiveTypes)
            ' The field is set before the Select so that the Custom branch can demote it.
            ' CustomIsSelected is kept in step with the final type, and UpdateDive picks the step
            ' builder from that flag.
            _DiveType = value

            Select Case _DiveType
                Case DiveTypes.DefaultPlanning
                    Planning.CustomIsSelected = False
                Case DiveTypes.Custom
                    ' Custom is only accepted for families before Saturation. Otherwise the type falls back
                    ' to Unplanned, and the notifications below report that.
                    If Planning.DecoTableManager.Family < TableFamily.Saturation Then
                        Planning.CustomIsSelected = True
                    Else
                        Planning.CustomIsSelected = False
                        _DiveType = DiveTypes.Unplanned
                    End If
                Case DiveTypes.Unplanned
                    Planning.CustomIsSelected = False
            End Select

            ' The dive is rebuilt before the notifications are raised, so bindings read the new
            ' series and steps.
            UpdateDive()

            NotifyPropertyChanged(NameOf(DiveType))
            NotifyPropertyChanged(NameOf(DiveIsDefault))
            NotifyPropertyChanged(NameOf(DiveIsCustom))
            NotifyPropertyChanged(NameOf(DiveTypeSelectionEnabled))
        End Set
    End Property
    Public ReadOnly Property DiveIsPlanned As Boolean
        Get
            If DiveType = DiveTypes.Unplanned Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public ReadOnly Property DiveIsDefault As Boolean
        Get
            If DiveType = DiveTypes.DefaultPlanning Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property DiveIsCustom As Boolean
        Get
            If DiveType = DiveTypes.Custom Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property DiveTypeSelectionEnabled As Boolean
        Get
            If EditorLocked = True Then
                Return False
            Else
                ' Reading this getter for Saturation or a later family also sets DiveType to Unplanned.
                ' That clears CustomIsSelected and rebuilds the chart and step list as a side
                ' effect. A locked editor returns False before that check, so a locked dive keeps
                ' its type.
                If Planning.DecoTableManager.Family >= TableFamily.Saturation Then
                    DiveType = DiveTypes.Unplanned
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
    End Property

#Region "Default"
    ''' <summary>
    ''' This is the template's ScheduleEditor. Most Default_ properties read or write through it.
    ''' </summary>
    Public ReadOnly Property DefaultEditor As ScheduleEditor
        Get
            Return Planning.ScheduleEditor
        End Get
    End Property

    ''' <summary>
    ''' True maps to the Custom data source and False to FromData. Any other data source reads as
    ''' False.
    ''' </summary>
    Public Property Default_RepetitiveCustom As Boolean
        Get
            If DefaultEditor.ModRepetitive.DataSource = RepetitiveDataSource.Custom Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = False Then
                DefaultEditor.ModRepetitive.DataSource = RepetitiveDataSource.FromData
            Else
                DefaultEditor.ModRepetitive.DataSource = RepetitiveDataSource.Custom
            End If

            NotifyPropertyChanged(NameOf(Default_RepetitiveCustom))
        End Set
    End Property
    ''' <summary>
    ''' The change goes through the template's own method instead of a direct field write, and the
    ''' getter reads the template back.
    ''' </summary>
    Public Property Default_FirstLevelDepth As Double
        Get
            Return Planning.FirstLevelDepth
        End Get
        Set(value As Double)
            Planning.DefaultEditor_ChangeDepth(value)

            NotifyPropertyChanged(NameOf(Default_FirstLevelDepth))
        End Set
    End Property
    Public Property Default_FirstLevelBottomTime As Double
        Get
            Return Planning.FirstLevelBottomTime
        End Get
        Set(value As Double)
            Planning.DefaultEditor_ChangeBT(value)

            NotifyPropertyChanged(NameOf(Default_FirstLevelBottomTime))
        End Set
    End Property
    ''' <summary>
    ''' The value is remembered as the nitrox level only while nitrox is on, so switching nitrox off
    ''' and on again restores it.
    ''' </summary>
    Public Property Default_OxygenLevel As Double
        Get
            Return Planning.OxygenLevel
        End Get
        Set(value As Double)
            If Default_NitroxDive = True Then NitroxO2Val = value
            Planning.OxygenLevel = value

            NotifyPropertyChanged(NameOf(Default_OxygenLevel))
        End Set
    End Property
    Private NitroxO2Val As Double
    Private Nitrox As Boolean
    ''' <summary>
    ''' Nitrox is assigned before the oxygen level changes, which stops the write of 21 from
    ''' overwriting NitroxO2Val. For example, nitrox on at 32, then off, gives oxygen 21 with 32
    ''' remembered; switching it on again gives oxygen 32.
    ''' </summary>
    Public Property Default_NitroxDive As Boolean
        Get
            Return Nitrox
        End Get
        Set(value As Boolean)
            Nitrox = value

            If value = False Then
                Default_OxygenLevel = 21
            Else
                Default_OxygenLevel = NitroxO2Val
            End If

            NotifyPropertyChanged(NameOf(Default_NitroxDive))
        End Set
    End Property
    Private Sub Default_AddLevel()
        Planning.DefaultEditor_AddLevel()
    End Sub
    ''' <summary>
    ''' The command parameter is cast with CType, so it must be a MultiLevel. Any other type makes
    ''' the cast throw.
    ''' </summary>
    Public ReadOnly Property Default_RemoveLevelCommand As ICommand = New SimpleCommand(Sub(f) Default_RemoveLevel(CType(f, MultiLevel)))

    Private Sub Default_RemoveLevel(ByVal f As MultiLevel)
        Planning.DefaultEditor_RemoveLevel(f)
    End Sub
    Public ReadOnly Property Default_AddLevelCommand As ICommand = New SimpleCommand(Sub() Default_AddLevel)


    Public ReadOnly Property Default_ModRiskFactors As DecoLibrary.ScheduleModifier_RiskFactors
        Get
            Return DefaultEditor.ModRiskFactors
        End Get
    End Property
    ''' <summary>
    ''' The penalty is hidden when the editor reports NaN or exactly zero.
    ''' </summary>
    Public ReadOnly Property Default_ShowSlowAscentPenality As Boolean
        Get
            If Double.IsNaN(DefaultEditor.SlowAscentPenality) = True Or DefaultEditor.SlowAscentPenality = 0.0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public Property Default_Workload As String
        Get
            Return DecoStringUtilities.GetWorkloadStr(Default_ModRiskFactors.Workload)
        End Get
        Set(value As String)
            ' The string is resolved in the context of the current table, so the same label can
            ' map differently depending on SelectedTable.
            Dim newworkload_v As DecoLibrary.Workloads = DecoStringUtilities.GetWorkload(value, SelectedTable)
            Default_ModRiskFactors.Workload = newworkload_v

            NotifyPropertyChanged(NameOf(Default_Workload))
        End Set
    End Property
    Public Property Default_ThermalComfort As String
        Get
            Return DecoStringUtilities.GetThermalComfortStr(Default_ModRiskFactors.ThermalComfort)
        End Get
        Set(value As String)
            ' The string is converted to the enum, and the risk-factor object stores the result.
            Dim newthermalcomfort_v As DecoLibrary.ThermalComforts = DecoStringUtilities.GetThermalComfort(value)

            Default_ModRiskFactors.ThermalComfort = newthermalcomfort_v
        End Set
    End Property

#End Region

#Region "Custom"
    ''' <summary>
    ''' Each step command is enabled by its matching Allowed property. Custom_NotifyCommands raises
    ''' that property after every index move and every schedule recompute.
    ''' </summary>
    Public ReadOnly Property Custom_PreviousDepthCommand As ICommand = _
        New ConditionalCommand(Sub() Custom_Previous_Depth,
                               Function() Custom_PreviousDepthAllowed,
                               Me, NameOf(Custom_PreviousDepthAllowed))
    Public ReadOnly Property Custom_NextDepthCommand As ICommand = _
        New ConditionalCommand(Sub() Custom_Next_Depth,
                               Function() Custom_NextDepthAllowed,
                               Me, NameOf(Custom_NextDepthAllowed))
    ''' <summary>
    ''' The index moves by exactly one, and the command's condition keeps it inside the table's
    ''' range.
    ''' </summary>
    Private Sub Custom_Previous_Depth()
        Planning.CustomEditor.CustomDepthIndex -= 1

        Custom_NotifyCommands()
    End Sub
    Private Sub Custom_Next_Depth()
        Planning.CustomEditor.CustomDepthIndex += 1

        Custom_NotifyCommands()
    End Sub
    Public ReadOnly Property Custom_PreviousBottomTimeCommand As ICommand = _
        New ConditionalCommand(Sub() Custom_PreviousBT,
                               Function() Custom_PreviousBottomTimeAllowed,
                               Me, NameOf(Custom_PreviousBottomTimeAllowed))
    Public ReadOnly Property Custom_NextBottomTimeCommand As ICommand = _
        New ConditionalCommand(Sub() Custom_NextBT,
                               Function() Custom_NextBottomTimeAllowed,
                               Me, NameOf(Custom_NextBottomTimeAllowed))
    Private Sub Custom_PreviousBT()
        Planning.CustomEditor.CustomBottomTimeIndex -= 1

        Custom_NotifyCommands()
    End Sub
    Private Sub Custom_NextBT()
        Planning.CustomEditor.CustomBottomTimeIndex += 1

        Custom_NotifyCommands()
    End Sub
    ''' <summary>
    ''' The indexes run from 0 to Count - 1 of their table lists. With 5 depths, index 4 disables
    ''' Next and index 0 disables Previous. An empty list gives Count - 1 = -1, so Next stays
    ''' disabled.
    ''' </summary>
    Public ReadOnly Property Custom_PreviousDepthAllowed As Boolean
        Get
            If Planning.CustomEditor.CustomDepthIndex > 0 Then Return True
            Return False
        End Get
    End Property
    Public ReadOnly Property Custom_NextDepthAllowed As Boolean
        Get
            If Planning.CustomEditor.CustomDepthIndex < (Planning.CustomEditor.TableValue_Depths.Count - 1) Then Return True
            Return False
        End Get
    End Property
    Public ReadOnly Property Custom_PreviousBottomTimeAllowed As Boolean
        Get
            If Planning.CustomEditor.CustomBottomTimeIndex > 0 Then Return True
            Return False
        End Get
    End Property
    Public ReadOnly Property Custom_NextBottomTimeAllowed As Boolean
        Get
            If Planning.CustomEditor.CustomBottomTimeIndex < (Planning.CustomEditor.TableValue_BottomTimes.Count - 1) Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' All four are raised together because a move on one axis can change which values the table
    ''' offers on the other.
    ''' </summary>
    Private Sub Custom_NotifyCommands()
        NotifyPropertyChanged(NameOf(Custom_PreviousDepthAllowed))
        NotifyPropertyChanged(NameOf(Custom_NextDepthAllowed))
        NotifyPropertyChanged(NameOf(Custom_PreviousBottomTimeAllowed))
        NotifyPropertyChanged(NameOf(Custom_NextBottomTimeAllowed))
    End Sub
#End Region

    ''' <summary>
    ''' Shared by both editors, so a recompute in either one rebuilds the chart and steps and
    ''' re-checks the custom step bounds.
    ''' </summary>
    Private Sub DefaultEditor_ScheduleComputed(sender As Object, e As EventArgs)
        UpdateDive()
        Custom_NotifyCommands()
    End Sub
    ''' <summary>
    ''' The series are regenerated before zooming, so the zoom target's point count reflects the
    ''' current schedule.
    ''' </summary>
    Friend Sub UpdateDive() Implements ISubPage.UpdatePage
        NotifyPropertyChanged(NameOf(DefaultEditor))
        NotifyPropertyChanged(NameOf(Default_ShowSlowAscentPenality))

        Planning.UpdateOutputSeries_Planning()
        Planning.UpdateOutputSeries_Max()

        ' Saturation and later families always zoom to the planning series. Otherwise the chart zooms to
        ' the maximum series when it exists and has at least as many points as the planning
        ' series.
        If Planning.DecoTableManager.Family >= TableFamily.Saturation Then
            Plotter.ZoomTargetSeries(Planning.Series_Planning)
        Else
            If Not Planning.Series_Max Is Nothing Then
                If Planning.Series_Max.Points.Count >= Planning.Series_Planning.Points.Count Then
                    Plotter.ZoomTargetSeries(Planning.Series_Max)
                Else
                    Plotter.ZoomTargetSeries(Planning.Series_Planning)
                End If
            Else
                Plotter.ZoomTargetSeries(Planning.Series_Planning)
            End If
        End If

        ' Forces the hosted chart to lay out again after the zoom change.
        Me.ChartObject.UpdateLayout()


        NotifyPropertyChanged(NameOf(SelectedTable))

        ' The builder is chosen from CustomIsSelected, which the DiveType setter keeps in step
        ' with the selected type.
        If Planning.CustomIsSelected = True Then
            Update_DiveSteps_Custom()
        Else
            Update_DiveSteps_Default()
        End If
    End Sub
    ''' <summary>
    ''' Time holds cumulative minutes from the start, and each step gets TimeAt (its start clock
    ''' time) and its end minute. For example, descent 2 and work 20 give descent 0 to 2 and bottom
    ''' work 2 to 22.
    ''' </summary>
    Private Sub Update_DiveSteps_Default()
        DiveSteps.Clear()

        Dim Time As Double
        Dim TimeAt As Date

        Dim StartAt As Date = Start_Time
        If StartAt = Nothing Then StartAt = Now

        Dim descentcolor As New SolidColorBrush(GVL.DecoSettings.SecondaryLightColor)
        Dim dbdcolor As New SolidColorBrush(GVL.DecoSettings.SecondaryDarkColor)
        Dim decobrightcolor As New SolidColorBrush(GVL.DecoSettings.TertiaryBrightColor)
        Dim decodarkcolor As New SolidColorBrush(GVL.DecoSettings.TertiaryDarkColor)
        Dim PreviousDepth As Double

        If Planning.FirstLevel.DescentTime > 0 Then
            TimeAt = StartAt
            Time = Planning.FirstLevel.DescentTime

            Dim descent_vm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_Descent, Planning.FirstLevelDepth,
                                                     Planning.FirstLevel.DescentTime, TimeAt, Time)
            descent_vm.ColorBrush = descentcolor
            DiveSteps.Add(descent_vm)
        End If

        If Planning.FirstLevel.WorkTime > 0 Then
            ' The work start is offset by the descent time even when no descent step was added.
            TimeAt = StartAt.AddMinutes(Planning.FirstLevel.DescentTime)
            Time = Planning.FirstLevel.DescentTime + Planning.FirstLevel.WorkTime

            Dim bbworkvm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_BottomWork, Planning.FirstLevelDepth,
                                                  Planning.FirstLevel.WorkTime, TimeAt, Time)
            bbworkvm.ColorBrush = dbdcolor
            DiveSteps.Add(bbworkvm)
        End If

        PreviousDepth = Planning.FirstLevelDepth

        ' Extra levels are added only when the editor reports the multi-level dive as valid.
        ' PreviousDepth follows the last level, and the final ascent starts from it.
        If DefaultEditor.MultiLevelDive_IsValid = True Then
            For ll As Integer = 0 To DefaultEditor.MultiLevelDive_ValidLevels.Count - 1
                Dim lvl As MultiLevel = DefaultEditor.MultiLevelDive_ValidLevels(ll)

                Dim mltm As Double
                ' The move time into a level comes from the level before it: the first level for
                ' index 0, otherwise the previous valid level. A NaN or zero move time skips the
                ' change-depth step, but the work step is still added.
                If ll = 0 Then
                    mltm = Planning.FirstLevel.MoveToNextTime
                Else
                    mltm = DefaultEditor.MultiLevelDive_ValidLevels(ll - 1).MoveToNextTime
                End If

                If Double.IsNaN(mltm) = False Then
                    If mltm <> 0 Then
                        TimeAt = StartAt.AddMinutes(Time)
                        Time += mltm

                        Dim mlvm As New DecoStep_ViewModel(DecoLibrary.Strings.Dive_Step_ChangeDepth, lvl.Depth, mltm, TimeAt, Time)
                        mlvm.ColorBrush = descentcolor
                        DiveSteps.Add(mlvm)
                    End If
                End If

                TimeAt = StartAt.AddMinutes(Time)
                Time += lvl.WorkTime
                Dim bbtvm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_BottomWork, lvl.Depth, lvl.WorkTime, TimeAt, Time)
                bbtvm.ColorBrush = dbdcolor
                PreviousDepth = lvl.Depth
                DiveSteps.Add(bbtvm)
            Next
        End If

        If Planning.SelectedDecoSchedule.Steps.Count <= 0 Then
            ' The ascent takes depth divided by ascent speed minutes, so depth 30 at 10 per minute
            ' gives 3. A zero speed gives an infinite or NaN duration.
            Dim ascentTime As Double = PreviousDepth / DefaultEditor.CustomAscentSpeedValue

            TimeAt = StartAt.AddMinutes(Time)
            Time += ascentTime

            Dim ascvm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_Ascent, 0, ascentTime, TimeAt, Time)
            ascvm.ColorBrush = descentcolor
            DiveSteps.Add(ascvm)
        Else
            ' Each schedule step's Reached is written on the DecoStep itself. The view models are
            ' collected first so the closing ascent can be appended before any of them are added
            ' to DiveSteps.
            Dim last_ds As DecoStep = Nothing
            Dim ds_vms As New List(Of DecoStep_ViewModel)

            For Each ds As DecoStep In Planning.SelectedDecoSchedule.Steps
                Dim subdecobrush As SolidColorBrush
                Dim decobrush As SolidColorBrush

                If ds.SurfaceDecompression = True Then
                    subdecobrush = decobrightcolor
                    decobrush = decodarkcolor
                Else
                    subdecobrush = descentcolor
                    decobrush = dbdcolor
                End If

                ds.Reached = StartAt.AddMinutes(Time)
                Time += ds.Time

                Dim ds_vm As New DecoStep_ViewModel(ds, Time)
                ' Names are matched in lower case against the keyword values. Work steps, and stop
                ' steps in a schedule without surface decompression, take the step's lighter
                ' brush. Stops in a surface-decompression schedule take the quaternary colour, and
                ' everything else takes the darker brush.
                If ds.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_WORK_AS)) Or
                    ds.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_WORK_DEC)) Or
                    (ds.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP)) And Planning.SelectedDecoSchedule.SurfaceDecompression = False) Then

                    ds_vm.ColorBrush = subdecobrush
                ElseIf ds.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP)) And Planning.SelectedDecoSchedule.SurfaceDecompression = True Then
                    ds_vm.ColorBrush = New SolidColorBrush(GVL.DecoSettings.QuaternaryColor)
                Else
                    ds_vm.ColorBrush = decobrush
                End If

                ds_vms.Add(ds_vm)

                last_ds = ds
            Next

            ' A closing ascent is added only when the last step ends below the surface. Its
            ' duration is that depth divided by the editor's ascent speed.
            If Not last_ds Is Nothing Then
                If last_ds.Depth <> 0 Then
                    Dim ascentTime As Double = last_ds.Depth / DefaultEditor.CustomAscentSpeedValue

                    TimeAt = StartAt.AddMinutes(Time)
                    Time += ascentTime

                    Dim ascvm As New DecoStep_ViewModel(DecoLibrary.Strings.Dive_Step_Ascent, 0, ascentTime, TimeAt, Time)
                    ascvm.ColorBrush = descentcolor
                    ds_vms.Add(ascvm)
                End If
            End If

            For Each ds_vm As DecoStep_ViewModel In ds_vms
                DiveSteps.Add(ds_vm)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds steps from the custom editor's table schedule. The bottom time read from the table
    ''' includes the descent, so work time is bottom time minus descent time. For example, depth 30
    ''' at descent speed 15 gives 2 minutes, and bottom time 20 then gives 18 minutes of work ending
    ''' at minute 20.
    ''' </summary>
    Private Sub Update_DiveSteps_Custom()
        DiveSteps.Clear()

        Dim Time As Double
        Dim TimeAt As Date

        Dim StartAt As Date = Start_Time
        If StartAt = Nothing Then StartAt = Now

        Dim descentcolor As New SolidColorBrush(GVL.DecoSettings.SecondaryLightColor)
        Dim dbdcolor As New SolidColorBrush(GVL.DecoSettings.SecondaryDarkColor)
        Dim decobrightcolor As New SolidColorBrush(GVL.DecoSettings.TertiaryBrightColor)
        Dim decodarkcolor As New SolidColorBrush(GVL.DecoSettings.TertiaryDarkColor)
        Dim backgroundcolor As New SolidColorBrush(GVL.DecoSettings.QuaternaryColor)
        Dim tableschedule As DecoSchedule = Planning.CustomEditor.DecoSchedule

        Dim divedepth As Double = tableschedule.TableDepthVal
        ' A NaN or infinite depth leaves the list empty. A NaN or infinite bottom time leaves only
        ' the descent step.
        If Double.IsNaN(divedepth) = False And Double.IsInfinity(divedepth) = False Then
            'Descent
            Dim descent_time As Double = divedepth / DecoTableManager.FamilyDetail.DescentSpeed
            If descent_time > 0 Then
                TimeAt = StartAt
                Time = descent_time

                Dim descent_vm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_Descent, divedepth,
                                                         descent_time, TimeAt, Time)
                descent_vm.ColorBrush = descentcolor
                DiveSteps.Add(descent_vm)
            End If

            Dim bottomtime As Double = tableschedule.TableBottomTimeVal
            If Double.IsNaN(bottomtime) = False And Double.IsInfinity(bottomtime) = False Then
                'Bottom work
                Dim worktime As Double = bottomtime - descent_time
                If worktime > 0 Then
                    TimeAt = StartAt.AddMinutes(descent_time)
                    Time = descent_time + worktime

                    Dim bbworkvm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_BottomWork, divedepth,
                                                           worktime, TimeAt, Time)
                    bbworkvm.ColorBrush = dbdcolor
                    DiveSteps.Add(bbworkvm)
                End If

                ' With no steps, the ascent runs straight from table depth, taking depth divided
                ' by water ascent speed minutes. For example, 30 at 10 gives 3. The variable holds
                ' a duration despite its name.
                If tableschedule.Steps.Count <= 0 Then
                    'Ascent
                    Dim WaterAscentSpeed As Double = tableschedule.TableDepthVal / DecoTableManager.FamilyDetail.WaterAscentSpeed
                    TimeAt = StartAt.AddMinutes(Time)
                    Time += WaterAscentSpeed

                    Dim ascvm As New DecoStep_ViewModel(GVL.DecoSettings.Strings.Dive_Step_Ascent, 0, WaterAscentSpeed, TimeAt, Time)
                    ascvm.ColorBrush = descentcolor
                    DiveSteps.Add(ascvm)

                Else
                    Dim prev_step As DecoStep = Nothing
                    Dim Steplist As New List(Of DecoStep_ViewModel)

                    ' i alternates shading between steps: 1 gives the light variant and 0 the dark
                    ' one, with bright or dark for surface decompression steps and descent or
                    ' bottom colours for water steps. Background-coloured stops do not flip i, so
                    ' three water steps shade light, dark, light.
                    Dim i As Byte = 1

                    Dim brush As SolidColorBrush = dbdcolor
                    For Each ds As DecoStep In tableschedule.Steps
                        'Decompression
                        ds.Reached = StartAt.AddMinutes(Time)
                        Time += ds.Time

                        Dim ds_vm As New DecoStep_ViewModel(ds, Time)

                        If ds.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP)) And tableschedule.SurfaceDecompression = True Then
                            ds_vm.ColorBrush = backgroundcolor
                        Else
                            If i = 1 And ds.SurfaceDecompression = True Then
                                brush = decobrightcolor
                                i = 0
                            ElseIf i = 1 And ds.SurfaceDecompression = False Then
                                brush = descentcolor
                                i = 0
                            ElseIf i = 0 And ds.SurfaceDecompression = True Then
                                brush = decodarkcolor
                                i = 1
                            Else
                                brush = dbdcolor
                                i = 1
                            End If
                            ds_vm.ColorBrush = brush
                        End If

                        Steplist.Add(ds_vm)

                        prev_step = ds
                    Next

                    'Ascent
                    If Not prev_step Is Nothing Then
                        If prev_step.Depth <> 0 Then
                            Dim AscentSpeed As Double = prev_step.Depth / DecoTableManager.FamilyDetail.WaterAscentSpeed

                            TimeAt = StartAt.AddMinutes(Time)
                            Time += AscentSpeed

                            Dim ascvm As New DecoStep_ViewModel(DecoLibrary.Strings.Dive_Step_Ascent, 0,
                                                                AscentSpeed, TimeAt, Time)
                            ' The ascent reads i without flipping it, so it takes the shade the
                            ' next step would have had, based on the last step's
                            ' surface-decompression flag.
                            If i = 1 And prev_step.SurfaceDecompression = True Then
                                brush = decobrightcolor
                            ElseIf i = 1 And prev_step.SurfaceDecompression = False Then
                                brush = descentcolor
                            ElseIf i = 0 And prev_step.SurfaceDecompression = True Then
                                brush = decodarkcolor
                            Else
                                brush = dbdcolor
                            End If
                            ascvm.ColorBrush = brush
                            Steplist.Add(ascvm)
                        End If
                    End If

                    For Each ds_vm As DecoStep_ViewModel In Steplist
                        DiveSteps.Add(ds_vm)
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does nothing for a page built without an existing dive. An Unplanned dive stores only the
    ''' oxygen, family, depth unit and table; otherwise the whole template is applied, and is the
    ''' last planning a new dive may start from. The sample
    ''' rate and summary are refreshed afterwards.
    ''' </summary>
    Friend Sub SaveToDive()
        If Not ExistingDiveVM Is Nothing Then
            If DiveType = DiveTypes.Unplanned Then
                ExistingDiveVM.Dive.Outline.ApplyUnplannedDive(Planning.OxygenLevel,
                                                               Planning.DecoTableManager.Family, GVL.DecoSettings.DefaultDepthUnit, Planning.DecoTableManager.SelectedTable)
            Else
                ExistingDiveVM.Dive.Outline.ApplyNewPlanningTemplate(Planning)
                ' After a planned save, the outline's planning becomes the last planning, from
                ' which a new dive may start.
                A.AppState.GetAtvDives.LastPlanning = ExistingDiveVM.Dive.Outline.Planning
            End If
            ExistingDiveVM.Dive.LiveMeasurements.UpdateSampleRate()

            ExistingDiveVM.UpdateSummaryWindow()
        End If
    End Sub

    ''' <summary>
    ''' Applying changes and saving are currently the same operation.
    ''' </summary>
    Friend Sub ApplyChanges()
        SaveToDive()
    End Sub

    Friend Sub ClosePage() Implements ISubPage.ClosePage
        CloseSubPage()
    End Sub

    ''' <summary>
    ''' With selection True nothing is released, and the page stays usable. Otherwise the chart is
    ''' disposed, both editor handlers are removed before the template is disposed, and the template
    ''' is disposed. For template-built pages, that template is the caller's object.
    ''' </summary>
    Friend Sub CloseSubPage(Optional selection As Boolean = False) Implements ISubPage.CloseSubPage
        If selection = False Then
            If Not Plotter Is Nothing Then
                Plotter.Dispose()
                Plotter = Nothing
            End If

            If Not Planning Is Nothing Then
                RemoveHandler DefaultEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed
                RemoveHandler Planning.CustomEditor.ScheduleComputed, AddressOf DefaultEditor_ScheduleComputed

                Planning.Dispose()
            End If
        End If
    End Sub
#End Region

#Region "Workload"
    ''' <summary>
    ''' Rebuilds the workload list for a table and remaps the stored workload to one the list still
    ''' offers. Table_Entirely is replaced by the current table before matching.
    ''' </summary>
    Private Sub Load_Workloads(Optional ByVal table_name As String = "")
        Dim WorkloadSource As New ObservableCollection(Of String)

        Dim oldworkload As DecoLibrary.Workloads = Default_ModRiskFactors.Workload
        If table_name.Equals(DecoLibrary.Strings.Table_Entirely) = True Then
            table_name = SelectedTable
        End If
        Dim newworkload_v As DecoLibrary.Workloads

        'All Workloads
        For Each wl As DecoLibrary.Workloads In System.Enum.GetValues(GetType(DecoLibrary.Workloads))
            WorkloadSource.Add(wl.ToString)
        Next

        ' Tables whose name contains the workload marker drop the Low_Medium option and turn
        ' Low_Medium into Low. Other tables drop the Light and Heavy options and turn Low or
        ' Medium into Low_Medium, so Medium becomes Low_Medium when switching to such a table.
        ' Remove does nothing for a string that is not in the list.
        If table_name.Contains(DecoLibrary.Strings.Table_Contains_Workload) = True Then
            If oldworkload = DecoLibrary.Workloads.Low_Medium Then newworkload_v = DecoLibrary.Workloads.Low Else newworkload_v = oldworkload

            WorkloadSource.Remove(DecoLibrary.Strings.Table_Low_Medium)
        Else
            If oldworkload = DecoLibrary.Workloads.Low OrElse oldworkload = DecoLibrary.Workloads.Medium Then newworkload_v = DecoLibrary.Workloads.Low_Medium Else newworkload_v = oldworkload

            WorkloadSource.Remove(DecoLibrary.Strings.Table_Light)
            WorkloadSource.Remove(DecoLibrary.Strings.Table_Heavy)
        End If

        Workloads = WorkloadSource
        NotifyPropertyChanged(NameOf(Workloads))

        ' The remapped workload is written back and the bound value refreshed, so the selection
        ' matches an option in the new list.
        Default_ModRiskFactors.Workload = newworkload_v
        NotifyPropertyChanged(NameOf(Default_Workload))
    End Sub
#End Region

End Class
