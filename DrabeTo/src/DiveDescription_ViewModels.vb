Imports System.Windows.Input

''' <summary>
''' Edits a copy of the current project's dive description (diving type, activity, tasks...).
''' ApplyChanges writes the copy back into the current project.
''' </summary>
Public Class DiveUC_DiveDescription_ViewModel
    Inherits ObservableObject
    Implements IDisposable

    Public ReadOnly Property TempProject As DiveProject

    Public Sub New()
        Dim p As DiveProject = A.AppState.GetProject.MyProject.DiveProject
        TempProject = New DiveProject(p.ProjectID)
        TempProject.UpdateProject(p)
        TempProject.UpdateDive(p)
    End Sub

    Friend Sub ApplyChanges()
        A.AppState.GetProject.MyProject.DiveProject.UpdateDive(TempProject)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' Edits a copy of a project description in three panels (company, location and client,
''' project) that can each be hidden.
''' </summary>
Public Class DiveUC_ProjectDescription_ViewModel
    Inherits ObservableObject
    Implements IDisposable

    Public ReadOnly Property TempProject As DiveProject
    Public ReadOnly Property Locked As Boolean

    Public Sub New(project As DiveProject, locked As Boolean, companyhidden As Boolean, clienthidden As Boolean, projecthidden As Boolean)
        TempProject = New DiveProject(project.ProjectID)
        TempProject.UpdateProject(project)
        TempProject.UpdateDive(project)
        Me.Locked = locked
        _companyhidden = companyhidden
        _clienthidden = clienthidden
        _projecthidden = projecthidden
    End Sub

    Private _companyhidden As Boolean
    Public Property CompanyPanelHidden As Boolean
        Get
            Return _companyhidden
        End Get
        Set(value As Boolean)
            _companyhidden = value
            NotifyPropertyChanged(NameOf(CompanyPanelHidden))
        End Set
    End Property
    Private _clienthidden As Boolean
    Public Property LocClientPanelHidden As Boolean
        Get
            Return _clienthidden
        End Get
        Set(value As Boolean)
            _clienthidden = value
            NotifyPropertyChanged(NameOf(LocClientPanelHidden))
        End Set
    End Property
    Private _projecthidden As Boolean
    Public Property ProjectPanelHidden As Boolean
        Get
            Return _projecthidden
        End Get
        Set(value As Boolean)
            _projecthidden = value
            NotifyPropertyChanged(NameOf(ProjectPanelHidden))
        End Set
    End Property

    Public ReadOnly Property ToggleCompanyPanelCommand As ICommand = New SimpleCommand(Sub() CompanyPanelHidden = Not CompanyPanelHidden)
    Public ReadOnly Property ToggleLocClientPanelCommand As ICommand = New SimpleCommand(Sub() LocClientPanelHidden = Not LocClientPanelHidden)
    Public ReadOnly Property ToggleProjectPanelCommand As ICommand = New SimpleCommand(Sub() ProjectPanelHidden = Not ProjectPanelHidden)

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' The preset project description of the options: edits the preset project itself, which the
''' presets page saves when it closes.
''' </summary>
Public Class DiveSubPage_Description_ViewModel
    Inherits ObservableObject

    Public ReadOnly Property Project As DiveProject
    Public ReadOnly Property DescriptionLocked As Boolean

    Public Sub New(project As DiveProject, locked As Boolean)
        Me.Project = project
        DescriptionLocked = locked
    End Sub

    Friend Sub ClosePage()
    End Sub
End Class
