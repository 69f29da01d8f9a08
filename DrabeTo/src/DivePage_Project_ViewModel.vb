''' <summary>
''' Backs the dive and project description page. It holds two child view models, rebuilds them in
''' UpdatePage and, in ClosePage, writes their TempProject back into the project held by A.AppState
''' and into every active dive. A separate flag, flipped by ShowDivePanelCommand, hides or shows the
''' dive panel.
''' </summary>
Public Class DivePage_Project_ViewModel
    Inherits AxPageVM
    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

#Region " VIEWMODEL PROPERTIES "

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.Dive_Project_Pagename
        End Get
    End Property

    Private _divedescription As DiveUC_DiveDescription_ViewModel
    Public ReadOnly Property DiveDescriptionVM As DiveUC_DiveDescription_ViewModel
        Get
            Return _divedescription
        End Get
    End Property

    Private _projectdescription As DiveUC_ProjectDescription_ViewModel
    Public ReadOnly Property ProjectDescriptionVM As DiveUC_ProjectDescription_ViewModel
        Get
            Return _projectdescription
        End Get
    End Property

    'Manage hiding the DivePanel
    Private _openpanelcommand As SimpleCommand = New SimpleCommand(AddressOf ShowDivePanel_Action)
    ''' <summary>
    ''' Starts False, so the dive panel is shown until the command first flips it.
    ''' </summary>
    Private _divepanelhidden As Boolean = False
    Public Property DivePanelHidden As Boolean
        Get
            Return _divepanelhidden
        End Get
        Set(value As Boolean)
            _divepanelhidden = value
            NotifyPropertyChanged(NameOf(Me.DivePanelHidden))
        End Set
    End Property
#End Region

#Region "COMMANDS"
    Public ReadOnly Property ShowDivePanelCommand As System.Windows.Input.ICommand
        Get
            Return _openpanelcommand
        End Get
    End Property
#End Region

#Region "COMMANDS_ACTION"
    Private Sub ShowDivePanel_Action()
        ' Each run inverts the flag and the setter raises the change notice, so two runs bring the
        ' panel back to its starting state.
        If DivePanelHidden Then DivePanelHidden = False Else DivePanelHidden = True
    End Sub
#End Region
    Friend Overrides Sub UpdatePage()
        ' These stay False when no project view model exists yet, so on the first UpdatePage all
        ' three project sub-panels start visible.
        Dim _companyhidden As Boolean
        Dim _clienthidden As Boolean
        Dim _projecthidden As Boolean
        If Not ProjectDescriptionVM Is Nothing Then
            _companyhidden = ProjectDescriptionVM.CompanyPanelHidden
            _clienthidden = ProjectDescriptionVM.LocClientPanelHidden
            _projecthidden = ProjectDescriptionVM.ProjectPanelHidden
        End If
        ' Both child view models are rebuilt on every UpdatePage; only the three hidden flags
        ' carry over from the previous project view model.
        _divedescription = New DiveUC_DiveDescription_ViewModel
        _projectdescription = New DiveUC_ProjectDescription_ViewModel(A.AppState.GetProject.MyProject.DiveProject, False, _companyhidden, _clienthidden, _projecthidden)
        ' Needed because the backing fields are replaced directly rather than through a setter;
        ' without it, bound views keep the old instances.
        NotifyPropertyChanged(NameOf(Me.ProjectDescriptionVM))
        NotifyPropertyChanged(NameOf(Me.DiveDescriptionVM))
    End Sub

    Friend Overrides Sub ClosePage(Optional ByVal caller As Boolean = False)
        If Not ProjectDescriptionVM Is Nothing Then
            ' Stores the project's own validity check in its validation flag before the project is
            ' pushed to the main project and to the active dives.
            ProjectDescriptionVM.TempProject.AppValidationRequested = ProjectDescriptionVM.TempProject.CheckValidProject
            ProjectDescriptionVM.Dispose()
            'Update DiveProject in Main Title Bar
            A.AppState.GetProject.MyProject.DiveProject.UpdateProject(ProjectDescriptionVM.TempProject)
            'Update active dive MyProjects (may be used for Autosets processing and Escape Strategies)
            For Each atvdive As Dive_Active_ViewModel In A.AppState.GetAtvDives.ActiveDives
                atvdive.Dive.UpdateProject(ProjectDescriptionVM.TempProject)
            Next
        End If

        If Not DiveDescriptionVM Is Nothing Then
            DiveDescriptionVM.Dispose()
            'Update DiveDescription in Main Title Bar
            A.AppState.GetProject.MyProject.DiveProject.UpdateDive(DiveDescriptionVM.TempProject)
        End If
    End Sub
End Class
