' Builds the objects behind the presets page: a description view model for the system's default
' project, a planning-template view model, and an alarms object with its status display turned
' off. UpdatePage creates fresh instances on each call and raises change notification for all
' three so bindings switch to the new objects. ClosePage closes the alarms, saves the presets
' through the system, then closes and drops the two sub-page view models.
Imports DecoLibrary

Public Class OptionsPage_Presets_ViewModel
    Inherits AxPageVM

    Private mDiveProjectVM As DiveSubPage_Description_ViewModel

    Private mDivePlanningVM As OptionSubPage_Planning_ViewModel
    Private mDiveAlarms As DiveAlarms

    Public Overrides ReadOnly Property PageName As String
        Get
            Return DDMSystem.GetInstance.Strings.Options_Presets_Pagename
        End Get
    End Property

    Public ReadOnly Property DiveProjectVM As DiveSubPage_Description_ViewModel
        Get
            Return Me.mDiveProjectVM
        End Get
    End Property
    Public ReadOnly Property DivePlanningVM As OptionSubPage_Planning_ViewModel
        Get
            Return Me.mDivePlanningVM
        End Get
    End Property
    Public ReadOnly Property DiveAlarms As DiveAlarms
        Get
            Return Me.mDiveAlarms
        End Get
    End Property

    Public Sub New(ByVal menu As AxMenuVM)
        MyBase.New(menu)
    End Sub
    Friend Overrides Sub UpdatePage()
        Me.mDiveProjectVM = New DiveSubPage_Description_ViewModel(DDMSystem.GetInstance.DefaultProject, False)
        Me.mDivePlanningVM = New OptionSubPage_Planning_ViewModel
        ' Preset alarms are created with FSW as their depth unit.
        Me.mDiveAlarms = New DiveAlarms(False, DepthUnit.FSW)
        Me.mDiveAlarms.ShowStatus = False

        NotifyPropertyChanged(NameOf(DiveAlarms))
        NotifyPropertyChanged(NameOf(DiveProjectVM))
        NotifyPropertyChanged(NameOf(DivePlanningVM))
    End Sub
    Friend Overrides Sub ClosePage(Optional keepalive As Boolean = False)
        Me.DiveAlarms.CloseAlarms()
        ' Presets are saved while both sub-page view models still exist, before they are closed
        ' below.
        DDMSystem.GetInstance.SavePresets()

        ' The view models are set to Nothing after closing, so a repeated ClosePage skips them.
        If DiveProjectVM IsNot Nothing Then
            Me.DiveProjectVM.ClosePage()
            Me.mDiveProjectVM = Nothing
        End If
        If DivePlanningVM IsNot Nothing Then
            Me.DivePlanningVM.ClosePage()
            Me.mDivePlanningVM = Nothing
        End If
    End Sub

End Class
