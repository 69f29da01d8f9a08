Imports System.Collections.ObjectModel
Imports DataStorageLibrary

''' <summary>
''' The project registry: every project of the projects store, and the current one (the project
''' loaded last).
''' </summary>
Public Class ProjectManager
    Inherits ObservableObject

    Private ReadOnly _DBprojects As IData_AxProjects
    Private ReadOnly _Projects As New ObservableCollection(Of AxProject_ViewModel)
    Private _MyProject As AxProject

    Public ReadOnly Property Projects As ObservableCollection(Of AxProject_ViewModel)
        Get
            Return _Projects
        End Get
    End Property
    Public ReadOnly Property MyProject As AxProject
        Get
            Return _MyProject
        End Get
    End Property

    Public Sub New(db As IData_AxProjects)
        _DBprojects = db
    End Sub

    ''' <summary>
    ''' Reads the registry; when it is empty a first project is made in the project root folder.
    ''' Projects read here may copy the current project, so this runs once the manager is reachable.
    ''' </summary>
    Friend Sub Load()
        _Projects.Clear()
        For Each r In _DBprojects.GetReferences()
            Dim p As AxProject = _DBprojects.GetSingle(r.ID)
            If p IsNot Nothing Then _Projects.Add(New AxProject_ViewModel(p, Me))
        Next
        Dim last As AxProject_ViewModel = _Projects.OrderByDescending(Function(p) p.RefTimeStamp).FirstOrDefault()
        If last Is Nothing Then
            last = AddProject(New AxProject(Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), Globals.Settings.ProjectRootPath, False), True)
        End If
        If last IsNot Nothing Then _MyProject = last.AxProject
    End Sub

    ''' <summary>
    ''' Registers the project and makes its folders; Nothing when the store refused it.
    ''' </summary>
    Public Function AddProject(p As AxProject, updateifexists As Boolean) As AxProject_ViewModel
        If Not _DBprojects.Add(p, updateifexists) Then Return Nothing
        Dim vm As AxProject_ViewModel = _Projects.FirstOrDefault(Function(x) x.AxProject.ID = p.ID)
        If vm IsNot Nothing Then _Projects.Remove(vm)
        vm = New AxProject_ViewModel(p, Me)
        _Projects.Add(vm)
        Try
            For Each suffix In {Globals.LogFolderSuffix, Globals.VideoFolderSuffix, Globals.ImageFolderSuffix}
                IO.Directory.CreateDirectory(vm.ProjectPath + suffix)
            Next
        Catch ex As Exception
            ' A project whose folder cannot be made is listed as lost.
        End Try
        Return vm
    End Function

    Public Function RemoveProject(p As AxProject) As Boolean
        If Not _DBprojects.Delete(p) Then Return False
        Dim vm As AxProject_ViewModel = _Projects.FirstOrDefault(Function(x) x.AxProject.ID = p.ID)
        If vm IsNot Nothing Then _Projects.Remove(vm)
        Return True
    End Function

    ''' <summary>
    ''' A change of project while dives are running needs the user's consent.
    ''' </summary>
    Public Function ConfirmProjectChange(p As AxProject_ViewModel) As Boolean
        If p Is Nothing Then Return False
        If A.AppState.GetAtvDives.ActiveDives.Count = 0 Then Return True
        Dim Wnd As New Wnd_MsgBox(Globals.Settings.Strings.Dialog_ContinueAnyway, MbButtons.YesNo, My.Application.MainWindow)
        Wnd.ShowDialog()
        Return Wnd.Result = MbResult.Yes
    End Function

    ''' <summary>
    ''' Makes p the current project and stamps it as loaded now.
    ''' </summary>
    Friend Sub SetCurrent(p As AxProject_ViewModel)
        p.AxProject.LastLoaded = Now
        _DBprojects.Update(p.AxProject)
        _MyProject = p.AxProject
        For Each vm In _Projects
            vm.NotifyPropertyChanged(NameOf(vm.Current))
        Next
        NotifyPropertyChanged(NameOf(MyProject))
    End Sub
End Class
