Imports System.Collections.ObjectModel
Imports System.Windows.Input

''' <summary>
''' The dive menu: project, active dives, archived dives, dashboard, team and dive options pages. It
''' opens on the active dives.
''' </summary>
Public Class DiveMenu_ViewModel
    Inherits AxMenuVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.D.GetAPP_Settings.Strings.Dive_Menu_Title
        End Get
    End Property

    Private ReadOnly _activedives As DivePage_ActiveDives_ViewModel

    Public Sub New()
        MyBase.New(Nothing)
        _activedives = New DivePage_ActiveDives_ViewModel(Me)
        Pages.Add(New DivePage_Project_ViewModel(Me))
        Pages.Add(_activedives)
        Pages.Add(New DivePage_ArchivedDives_ViewModel(Me))
        Pages.Add(New DivePage_Dashboard_ViewModel(Me))
        Pages.Add(New DivePage_Team_ViewModel(Me))
        Pages.Add(New OptionsPage_Presets_ViewModel(Me))
        _currentpage = _activedives
    End Sub
End Class

''' <summary>
''' The running dives. A new dive takes the diver chosen, the current project, the numbering
''' and system of the settings, and a copy of the default planning.
''' </summary>
Public Class DivePage_ActiveDives_ViewModel
    Inherits AxPageVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.D.GetAPP_Settings.Strings.Dive_ActiveDives_Pagename
        End Get
    End Property

    Public ReadOnly Property ActiveDives As ObservableCollection(Of Dive_Active_ViewModel)
        Get
            Return A.D.GetAtvDives.ActiveDives
        End Get
    End Property

    ''' <summary>
    ''' The divers a new dive can be made for.
    ''' </summary>
    Public ReadOnly Property Divers As ObservableCollection(Of AxEmployee_ViewModel)
        Get
            Return DataInterface.Data.Employees
        End Get
    End Property

    Public ReadOnly Property NewDiveCommand As ICommand = New SimpleCommand(Sub(p) NewDive(TryCast(p, AxEmployee_ViewModel)?.AxEmployee))
    Public ReadOnly Property FinishDiveCommand As ICommand = New SimpleCommand(Sub(p) FinishDive(TryCast(p, Dive_Active_ViewModel)))

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Private Sub NewDive(diver As AxEmployee)
        If diver Is Nothing Then Return
        Dim wnd As New WndDiveNew_View(New WndDiveNew_ViewModel(diver))
        wnd.ShowDialog()

        Dim cfg As Config = A.D.GetAPP_Settings
        Dim prj As AxProject = A.D.GetProject.MyProject
        Dim d As New AxDive(diver, prj.DiveProject, prj.Path)
        cfg.DiveNumber += 1
        d.DiveNumber = cfg.DiveNumber
        d.DiveNumberPrefix = cfg.DivePrefix
        d.SystemID = cfg.SystemID
        d.SystemName = cfg.SystemName
        d.Outline.ApplyNewPlanningTemplate(New DecoLibrary.PlanningTemplate(cfg.DefaultPlanning_NAS, diver.GetRepetitiveDiveData, diver.GetDiverRiskFactorData))
        A.D.GetAtvDives.NewDive(d)
    End Sub

    ''' <summary>
    ''' A finished dive is archived as its first revision and leaves the active dives.
    ''' </summary>
    Private Sub FinishDive(vm As Dive_Active_ViewModel)
        If vm Is Nothing Then Return
        Dim archive As New ArchivedDive_ViewModel(New AxDiveQuickRef(vm.Dive), DivePage_ArchivedDives_ViewModel.ArchivePath, False)
        archive.AddRevision(vm.Dive, True)
        A.D.GetAtvDives.Remove(vm)
    End Sub

    Friend Overrides Sub UpdatePage()
        NotifyPropertyChanged(NameOf(ActiveDives))
    End Sub
End Class

''' <summary>
''' The archived dives of the current project, from its quick-reference list.
''' </summary>
Public Class DivePage_ArchivedDives_ViewModel
    Inherits AxPageVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.D.GetAPP_Settings.Strings.Dive_ArchivedDives_Pagename
        End Get
    End Property

    Public ReadOnly Property ArchivedDives As New ObservableCollection(Of ArchivedDive_ViewModel)

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    ''' <summary>
    ''' The folder of the archived dives and of their quick-reference lists, as the employee
    ''' export and import use it.
    ''' </summary>
    Friend Shared Function ArchivePath() As String
        Return DataInterface.DataRootPath & SqlStrings.DataFolderName
    End Function

    Friend Overrides Sub UpdatePage()
        ArchivedDives.Clear()
        Dim prj As AxProject = A.D.GetProject.MyProject
        If prj Is Nothing Then Return
        Dim folder As String = ArchivePath()
        For Each qr As AxDiveQuickRef In New XmlFile_AxDivesQuickRef(folder, prj.DiveProject.ProjectID).GetObjects()
            Dim ad As New ArchivedDive_ViewModel(qr, folder, False)
            ad.Refresh_FullDive()
            ArchivedDives.Add(ad)
        Next
    End Sub

    Friend Overrides Sub ClosePage(Optional p0 As Boolean = False)
        If Not p0 Then ArchivedDives.Clear()
    End Sub
End Class

''' <summary>
''' The dive dashboard page: the active dives with the dashboard of the first one.
''' </summary>
Public Class DivePage_Dashboard_ViewModel
    Inherits AxPageVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.D.GetAPP_Settings.Strings.Dive_Dashboard_Pagename
        End Get
    End Property

    Public ReadOnly Property ActiveDives As ObservableCollection(Of Dive_Active_ViewModel)
        Get
            Return A.D.GetAtvDives.ActiveDives
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub
End Class

''' <summary>
''' The team of an active dive: its supervisor, four named divers and the tenders, picked among
''' the employees.
''' </summary>
Public Class DivePage_Team_ViewModel
    Inherits AxPageVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.D.GetAPP_Settings.Strings.Dive_Team_Pagename
        End Get
    End Property

    Public ReadOnly Property ActiveDives As ObservableCollection(Of Dive_Active_ViewModel)
        Get
            Return A.D.GetAtvDives.ActiveDives
        End Get
    End Property

    Private _selected As Dive_Active_ViewModel
    Public Property SelectedDive As Dive_Active_ViewModel
        Get
            Return _selected
        End Get
        Set(value As Dive_Active_ViewModel)
            _selected = value
            NotifyPropertyChanged(NameOf(SelectedDive))
            NotifyPropertyChanged(NameOf(Team))
            NotifyPropertyChanged(NameOf(Tenders))
        End Set
    End Property

    Public ReadOnly Property Team As DiveTeam
        Get
            Return _selected?.Dive.Team
        End Get
    End Property

    ''' <summary>
    ''' A copy of the team's tenders, taken anew after each change so that the list shown follows.
    ''' </summary>
    Public ReadOnly Property Tenders As List(Of Employee)
        Get
            Return Team?.Tenders.ToList
        End Get
    End Property

    Public ReadOnly Property People As IEnumerable(Of AxEmployee)
        Get
            Return DataInterface.Data.Employees.Select(Function(e) e.AxEmployee).ToList
        End Get
    End Property

    Public ReadOnly Property AddTenderCommand As ICommand = New SimpleCommand(Sub(p) AddTo(Team?.Tenders, TryCast(p, Employee)))
    Public ReadOnly Property RemoveTenderCommand As ICommand = New SimpleCommand(Sub(p) RemoveFrom(Team?.Tenders, TryCast(p, Employee)))

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Private Sub AddTo(list As List(Of Employee), e As Employee)
        If list Is Nothing OrElse e Is Nothing OrElse list.Contains(e) Then Return
        list.Add(e)
        NotifyPropertyChanged(NameOf(Tenders))
    End Sub

    Private Sub RemoveFrom(list As List(Of Employee), e As Employee)
        If list Is Nothing OrElse e Is Nothing Then Return
        list.Remove(e)
        NotifyPropertyChanged(NameOf(Tenders))
    End Sub

    Friend Overrides Sub UpdatePage()
        If _selected Is Nothing OrElse Not ActiveDives.Contains(_selected) Then SelectedDive = ActiveDives.FirstOrDefault
        NotifyPropertyChanged(NameOf(ActiveDives))
        NotifyPropertyChanged(NameOf(People))
    End Sub
End Class
