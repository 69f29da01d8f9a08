' Drives a page that lists known projects, lets the user pick, switch to, create, copy or delete
' one, and browses and edits files inside the picked project's folder. UpdatePage splits
' Globals.ProjectManager.Projects into folders that exist and folders that are missing.
' UpdateDisplayedProjects then filters and sorts these into the bound list. Choosing a project
' roots the owned UC_FileFolderTreeView at its folder. The tree's selection then gates the rename,
' delete, open and export commands through PropertyChanged. Most commands are ConditionalCommand
' instances tied to a property name of this view model, so each setter raises PropertyChanged for
' every enabling property its value feeds.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DataStorageLibrary
Imports DataStorageLibrary.ClassifyingEnumerations
Imports Microsoft.VisualBasic.FileIO

Public Class ProjectPage_Selection_ViewModel : Inherits AxPageVM

    ''' <summary>
    ''' Holds the open new-project window, if any. CreateNewProject opens a window only while this
    ''' is Nothing, and CancelNewProject sets it back to Nothing.
    ''' </summary>
    Private _NewProjectWindow As WndNewProject
    ''' <summary>
    ''' Projects whose folder existed at the last UpdatePage. Together with _LostProjects it splits
    ''' ProjectManager.Projects by ValidPath.
    ''' </summary>
    Dim _AvailProjectsAll As New ObservableCollection(Of AxProject_ViewModel)
    Dim _LostProjects As New ObservableCollection(Of AxProject_ViewModel)
    ''' <summary>
    ''' The bound list. UpdateDisplayedProjects replaces it with a new instance rather than changing
    ''' it, so the binding sees changes only through the DisplayedObjects notification.
    ''' </summary>
    Dim _AvailProjectsFiltered As New ObservableCollection(Of AxProject_ViewModel)
    Dim _SearchText As String
    Dim _ShowLostProjects As Boolean
    Dim _SelectedProject As AxProject_ViewModel
    Dim _NewProjectName As String
    Dim _NewProjectPath As String
    Dim _NewProjectCopyLogs As Boolean
    Dim _NewProjectLogCopiesPath As String

    ''' <summary>
    ''' Only this command takes a parameter, the clicked item. The others pass this object and a
    ''' property name so their availability follows that property's notifications.
    ''' </summary>
    Private _SelectProjectCommand As New ConditionalCommand(AddressOf SelectProject, Function(p) SelectProjectEnabled(p))
    ''' <summary>
    ''' Switching is offered only while SelectEnabled holds: a selected project that is not current
    ''' and whose folder exists.
    ''' </summary>
    Private _ApplyProjectCommand As New ConditionalCommand(AddressOf ApplySelection, Function() SelectEnabled, Me, NameOf(SelectEnabled))
    Private _DeleteProjectCommand As New ConditionalCommand(AddressOf DeleteProject, Function() DeleteEnabled, Me, NameOf(DeleteEnabled))
    Private _CopyProjectCommand As New ConditionalCommand(AddressOf CopyProject, Function() BrowseEnabled, Me, NameOf(BrowseEnabled))
    Private _NewProjectCommand As New SimpleCommand(AddressOf CreateNewProject)
    Private _CreateNewProjectCommand As New SimpleCommand(AddressOf InsertProject)
    Private _SelectNewProjectPathCommand As New SimpleCommand(AddressOf SelectNewProjectPath)
    ''' <summary>
    ''' Offered only while the chosen root differs from the stored default, so saving the same value
    ''' again is not possible.
    ''' </summary>
    Private _SetPathAsDefaultCommand As New ConditionalCommand(AddressOf SetNewProjectPathAsDefault, Function() NewDefaultPath, Me, NameOf(NewDefaultPath))
    Private _SelectNewProjectLogCopiesPathCommand As New SimpleCommand(AddressOf SelectNewProjectLogCopiesPath)
    Private _SetExportPathAsDefaultCommand As New ConditionalCommand(AddressOf SetNewProjectLogCopiesPathAsDefault, Function() NewDefaultLogPath, Me, NameOf(NewDefaultLogPath))
    Private _RenameItemCommand As New ConditionalCommand(AddressOf RenameItem, Function() EditEnabled, Me, NameOf(EditEnabled))
    Private _DeleteItemCommand As New ConditionalCommand(AddressOf DeleteItem, Function() EditEnabled, Me, NameOf(EditEnabled))
    Private _OpenItemCommand As New ConditionalCommand(AddressOf OpenItem, Function() EditEnabled, Me, NameOf(EditEnabled))
    Private _ExportItemCommand As New ConditionalCommand(AddressOf ExportItems, Function() Exportable, Me, NameOf(Exportable))

    ''' <summary>
    ''' Read once when the page is built, so later changes to the strings in settings do not reach
    ''' this title.
    ''' </summary>
    Private _PageName As String = Globals.Settings.Strings.Projects_Selection_Pagename
    Public Overrides ReadOnly Property PageName As String
        Get
            Return _PageName
        End Get
    End Property


    ''' <summary>
    ''' Returns whichever instance UpdateDisplayedProjects last built, so a caller holding an older
    ''' reference will not see later filtering.
    ''' </summary>
    Public ReadOnly Property DisplayedObjects() As ObservableCollection(Of AxProject_ViewModel)
        Get
            Return _AvailProjectsFiltered
        End Get
    End Property


    ''' <summary>
    ''' True when at least one project folder was missing at the last UpdatePage. It is notified
    ''' only there, not after a delete.
    ''' </summary>
    Public ReadOnly Property MissingProjects As Boolean
        Get
            If _LostProjects.Count > 0 Then Return True Else Return False
        End Get
    End Property
    ''' <summary>
    ''' Each real change rebuilds the list. Matching is a case-insensitive substring test on RefName
    ''' or DateCreatedStr, and an empty or Nothing value shows every project.
    ''' </summary>
    Public Property SearchText() As String
        Get
            Return _SearchText
        End Get
        Set(value As String)
            If Not _SearchText = value Then
                _SearchText = value
                NotifyPropertyChanged(NameOf(SearchText))
                UpdateDisplayedProjects()
            End If
        End Set
    End Property
    ''' <summary>
    ''' When on, projects with a missing folder are added after the existing ones before the common
    ''' sort.
    ''' </summary>
    Public Property ShowLostProjects As Boolean
        Get
            Return _ShowLostProjects
        End Get
        Set(value As Boolean)
            If _ShowLostProjects <> value Then
                _ShowLostProjects = value
                NotifyPropertyChanged(NameOf(ShowLostProjects))
                UpdateDisplayedProjects()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Clears IsSelected on the old item before setting it on the new one, so at most one item is
    ''' marked. The tree is re-rooted at the new project's folder, or given no root when set to
    ''' Nothing. It also re-raises the enabling properties that depend on the selection.
    ''' </summary>
    Public Property SelectedProject() As AxProject_ViewModel
        Get
            Return _SelectedProject
        End Get
        Set(value As AxProject_ViewModel)
            If _SelectedProject IsNot Nothing Then
                _SelectedProject.IsSelected = False
            End If
            _SelectedProject = value
            If _SelectedProject IsNot Nothing Then
                _SelectedProject.IsSelected = True
                FileFolderTree.RootPath = _SelectedProject.ProjectPath
            Else
                FileFolderTree.RootPath = Nothing
            End If
            NotifyPropertyChanged(NameOf(SelectedProject))
            NotifyPropertyChanged(NameOf(BrowseEnabled))
            OnSelectedDataItems_TreeView_Changed()
        End Set
    End Property
    ''' <summary>
    ''' Raises notifications for the three derived folder paths, since each of them embeds the name.
    ''' </summary>
    Public Property NewProjectName() As String
        Get
            Return _NewProjectName
        End Get
        Set(value As String)
            _NewProjectName = value
            StringUtilities.CleanFileName(_NewProjectName)
            NotifyPropertyChanged(NameOf(NewProjectName))
            NotifyPropertyChanged(NameOf(NewProjectLogPath))
            NotifyPropertyChanged(NameOf(NewProjectVideoPath))
            NotifyPropertyChanged(NameOf(NewProjectImagePath))
        End Set
    End Property
    ''' <summary>
    ''' Also notifies NewDefaultPath, which compares this value with the stored default root.
    ''' </summary>
    Public Property NewProjectPath() As String
        Get
            Return _NewProjectPath
        End Get
        Set(value As String)
            _NewProjectPath = value
            NotifyPropertyChanged(NameOf(NewProjectPath))
            NotifyPropertyChanged(NameOf(NewProjectLogPath))
            NotifyPropertyChanged(NameOf(NewProjectVideoPath))
            NotifyPropertyChanged(NameOf(NewProjectImagePath))
            NotifyPropertyChanged(NameOf(NewDefaultPath))
        End Set
    End Property
    ''' <summary>
    ''' Adds one separator to a non-blank root that lacks one, trims spaces from the name, then
    ''' appends the log suffix. For example, root "R" and name " Alpha " give "R" + separator +
    ''' "Alpha" + LogFolderSuffix. VB concatenation treats a Nothing root or name as empty.
    ''' </summary>
    Public ReadOnly Property NewProjectLogPath As String
        Get
            Dim tempPath As String = NewProjectPath
            If Not String.IsNullOrWhiteSpace(tempPath) Then
                If Not tempPath.Last = Globals.PathSeparator Then tempPath += Globals.PathSeparator
            End If
            Dim tempName As String = NewProjectName
            If Not String.IsNullOrWhiteSpace(tempName) Then tempName = tempName.Trim(" "c)
            Return tempPath + tempName + Globals.LogFolderSuffix
        End Get
    End Property
    ''' <summary>
    ''' Built the same way as NewProjectLogPath, but ends with VideoFolderSuffix.
    ''' </summary>
    Public ReadOnly Property NewProjectVideoPath As String
        Get
            Dim tempPath As String = NewProjectPath
            If Not String.IsNullOrWhiteSpace(tempPath) Then
                If Not tempPath.Last = Globals.PathSeparator Then tempPath += Globals.PathSeparator
            End If
            Dim tempName As String = NewProjectName
            If Not String.IsNullOrWhiteSpace(tempName) Then tempName = tempName.Trim(" "c)
            Return tempPath + tempName + Globals.VideoFolderSuffix
        End Get
    End Property
    ''' <summary>
    ''' Built the same way as NewProjectLogPath, but ends with ImageFolderSuffix.
    ''' </summary>
    Public ReadOnly Property NewProjectImagePath As String
        Get
            Dim tempPath As String = NewProjectPath
            If Not String.IsNullOrWhiteSpace(tempPath) Then
                If Not tempPath.Last = Globals.PathSeparator Then tempPath += Globals.PathSeparator
            End If
            Dim tempName As String = NewProjectName
            If Not String.IsNullOrWhiteSpace(tempName) Then tempName = tempName.Trim(" "c)
            Return tempPath + tempName + Globals.ImageFolderSuffix
        End Get
    End Property
    Public Property NewProjectLogCopies As Boolean
        Get
            Return _NewProjectCopyLogs
        End Get
        Set(value As Boolean)
            _NewProjectCopyLogs = value
            NotifyPropertyChanged(NameOf(NewProjectLogCopies))
        End Set
    End Property
    ''' <summary>
    ''' Notifies NewDefaultLogPath so the set-as-default command re-evaluates against the stored
    ''' export path.
    ''' </summary>
    Public Property NewProjectLogCopiesPath As String
        Get
            Return _NewProjectLogCopiesPath
        End Get
        Set(value As String)
            _NewProjectLogCopiesPath = value
            NotifyPropertyChanged(NameOf(NewProjectLogCopiesPath))
            NotifyPropertyChanged(NameOf(NewDefaultLogPath))
        End Set
    End Property


    ''' <summary>
    ''' Clicking the already selected item does nothing. Otherwise the project's data object is
    ''' loaded the first time it is selected and reused after that.
    ''' </summary>
    Private Sub SelectProject(p As AxProject_ViewModel)
        If p IsNot SelectedProject Then
            SelectedProject = p
            If Not SelectedProject.DataObjectLoaded Then SelectedProject.LoadDataObject()
        End If
    End Sub
    ''' <summary>
    ''' ProjectManager decides whether the switch may proceed. Refreshing the list afterwards also
    ''' re-raises SelectEnabled and DeleteEnabled, because the current flag has moved.
    ''' </summary>
    Private Sub ApplySelection()
        If Globals.ProjectManager.ConfirmProjectChange(SelectedProject) Then
            SelectedProject.SetProjectAsCurrent()
            UpdateDisplayedProjects()
        End If
    End Sub

    ''' <summary>
    ''' Two paths, chosen by whether the project folder still exists. An existing folder gets a
    ''' two-choice dialog, where choice1 also sends the folder to the recycle bin. A missing folder
    ''' gets a yes/no prompt that only drops the registration. Both paths then remove the project
    ''' from the manager and from whichever local list holds it, and reselect the current project.
    ''' </summary>
    Private Sub DeleteProject()
        If SelectedProject.ValidPath Then
            Dim msg As String = Globals.Settings.Strings.Dialog_ExplorerWarning
            Dim choice1 As New ChoiceViewModel(Globals.Settings.Strings.Button_Delete, Globals.Settings.Strings.Dialog_DeleteFilesAlso, False)
            Dim choice2 As New ChoiceViewModel(Globals.Settings.Strings.Button_Keep, Globals.Settings.Strings.Dialog_KeepFiles, False)
            Dim choices As New List(Of ChoiceViewModel)
            choices.Add(choice1)
            choices.Add(choice2)
            Dim Wnd As New Wnd_Choices(msg, choices, My.Application.MainWindow)
            Wnd.ShowDialog()
            ' Either choice returns Yes. Only the choice made decides whether files are deleted,
            ' so keeping files still unregisters the project.
            If Wnd.Result = MbResult.Yes Then
                If Wnd.SelectedChoice Is choice1 Then
                    Try
                        Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(SelectedProject.AxProject.Path & SelectedProject.AxProject.Name, UIOption.AllDialogs, RecycleOption.SendToRecycleBin)
                    Catch ex As Exception

                    End Try
                End If
                Globals.ProjectManager.RemoveProject(SelectedProject.AxProject)
                If _AvailProjectsAll.Contains(SelectedProject) Then _AvailProjectsAll.Remove(SelectedProject)
                If _LostProjects.Contains(SelectedProject) Then _LostProjects.Remove(SelectedProject)
                UpdateDisplayedProjects()
                ' Returns at the first project flagged Current. SelectProject then selects it and
                ' loads its data if needed.
                For Each Project In Globals.ProjectManager.Projects
                    If Project.Current Then
                        SelectProject(Project)
                        Return
                    End If
                Next
            End If
        Else
            Dim msg As String = Globals.Settings.Strings.Dialog_DirectoryNotFound
            Dim Wnd As New Wnd_MsgBox(msg, MbButtons.YesNo, My.Application.MainWindow)
            Wnd.ShowDialog()
            If Wnd.Result = MbResult.Yes Then
                ' Only the registration is removed here, because there is no folder to delete.
                Globals.ProjectManager.RemoveProject(SelectedProject.AxProject)
                If _AvailProjectsAll.Contains(SelectedProject) Then _AvailProjectsAll.Remove(SelectedProject)
                If _LostProjects.Contains(SelectedProject) Then _LostProjects.Remove(SelectedProject)
                UpdateDisplayedProjects()
                For Each Project In Globals.ProjectManager.Projects
                    If Project.Current Then
                        SelectProject(Project)
                        Return
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' This copies the folder of ProjectManager.MyProject, not SelectedProject. The copy goes into
    ''' a subfolder named after that project inside the chosen folder. A failed copy shows its error.
    ''' </summary>
    Private Sub CopyProject()
        ' The dialog starts at the project's parent path, and its description names the project
        ' being copied.
        Dim FBD As New Windows.Forms.FolderBrowserDialog With {
            .ShowNewFolderButton = True,
            .RootFolder = Environment.SpecialFolder.MyComputer,
            .SelectedPath = Globals.ProjectManager.MyProject.Path,
            .Description = Globals.Settings.Strings.Dialog_ChooseFolderForCopy + Globals.ProjectManager.MyProject.Name + ": "
        }
        Dim Result As Windows.Forms.DialogResult = FBD.ShowDialog()
        If Result = Windows.Forms.DialogResult.OK Then
            Try
                A.Extensions.CopyDirectory(New DirectoryInfo(Globals.ProjectManager.MyProject.Path + Globals.PathSeparator + Globals.ProjectManager.MyProject.Name), FBD.SelectedPath + Globals.PathSeparator + Globals.ProjectManager.MyProject.Name)
            Catch ex As Exception
                Windows.MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the list from the two backing lists. Each entry's ValidPath is checked again, so a
    ''' project whose folder state has changed since UpdatePage is left out of its old group.
    ''' </summary>
    Private Sub UpdateDisplayedProjects()
        If _ShowLostProjects Then
            _AvailProjectsFiltered = New ObservableCollection(Of AxProject_ViewModel)
            For Each Project In _AvailProjectsAll
                If Project.ValidPath Then
                    If String.IsNullOrEmpty(_SearchText) Then
                        _AvailProjectsFiltered.Add(Project)
                    ElseIf (Not Project.RefName Is Nothing AndAlso Project.RefName.ToLower.Contains(_SearchText.ToLower)) OrElse (Not Project.DateCreatedStr Is Nothing AndAlso Project.DateCreatedStr.ToLower.Contains(_SearchText.ToLower)) Then
                        _AvailProjectsFiltered.Add(Project)
                    End If
                End If
            Next
            For Each Project In _LostProjects
                If Not Project.ValidPath Then
                    If String.IsNullOrEmpty(_SearchText) Then
                        _AvailProjectsFiltered.Add(Project)
                    ElseIf (Not Project.RefName Is Nothing AndAlso Project.RefName.ToLower.Contains(_SearchText.ToLower)) OrElse (Not Project.DateCreatedStr Is Nothing AndAlso Project.DateCreatedStr.ToLower.Contains(_SearchText.ToLower)) Then
                        _AvailProjectsFiltered.Add(Project)
                    End If
                End If
            Next
        Else
            _AvailProjectsFiltered = New ObservableCollection(Of AxProject_ViewModel)
            For Each Project In _AvailProjectsAll
                If Project.ValidPath Then
                    If String.IsNullOrEmpty(_SearchText) Then
                        _AvailProjectsFiltered.Add(Project)
                    ElseIf (Not Project.RefName Is Nothing AndAlso Project.RefName.ToLower.Contains(_SearchText.ToLower)) OrElse (Not Project.DateCreatedStr Is Nothing AndAlso Project.DateCreatedStr.ToLower.Contains(_SearchText.ToLower)) Then
                        _AvailProjectsFiltered.Add(Project)
                    End If
                End If
            Next
        End If
        ' Sorts after filtering, newest RefTimeStamp first. Missing-folder projects are therefore
        ' mixed in by date rather than kept at the end.
        _AvailProjectsFiltered = New ObservableCollection(Of AxProject_ViewModel)(_AvailProjectsFiltered.OrderByDescending(Function(p) p.RefTimeStamp))
        NotifyPropertyChanged(NameOf(DisplayedObjects))
        ' Re-raises the enabling properties, since the current or selected project may have
        ' changed.
        OnSelectedDataItems_TreeView_Changed()
    End Sub


    ''' <summary>
    ''' Fills the form fields with defaults from settings before the window binds to this object. A
    ''' second request while a window is open is ignored.
    ''' </summary>
    Private Sub CreateNewProject()
        If _NewProjectWindow Is Nothing Then
            NewProjectName = Globals.Settings.Strings.OTHER_Empty
            NewProjectPath = Globals.Settings.ProjectRootPath
            NewProjectLogCopies = False
            NewProjectLogCopiesPath = Globals.Settings.LogExportPath
            _NewProjectWindow = New WndNewProject(Me)
            _NewProjectWindow.Show()
        End If
    End Sub
    ''' <summary>
    ''' Clears the form and forgets the window, so the next CreateNewProject opens a fresh one.
    ''' </summary>
    Public Sub CancelNewProject()
        NewProjectName = Globals.Settings.Strings.OTHER_Empty
        NewProjectPath = Globals.Settings.Strings.OTHER_Empty
        NewProjectLogCopies = False
        NewProjectLogCopiesPath = Globals.Settings.Strings.OTHER_Empty
        If _NewProjectWindow IsNot Nothing Then _NewProjectWindow = Nothing
    End Sub
    ''' <summary>
    ''' The trimmed name is required. When it is blank, a message is shown and the window stays open
    ''' for correction.
    ''' </summary>
    Private Sub InsertProject()
        Dim tempTitle As String = NewProjectName
        tempTitle = tempTitle.Trim(" "c)
        If String.IsNullOrWhiteSpace(tempTitle) Then
            Dim Wnd As New Wnd_MsgBox(Globals.Settings.Strings.Dialog_NoNameDefined, Nothing)
            Wnd.ShowDialog()
            Return
        End If
        ' An entry with the same name and the same root (RefText1) is switched to instead of being
        ' created twice. The window then closes whether or not the switch was confirmed.
        For Each Project In Globals.ProjectManager.Projects
            If Project.RefName = tempTitle And Project.RefText1 = NewProjectPath Then
                If Globals.ProjectManager.ConfirmProjectChange(Project) Then
                    Project.SetProjectAsCurrent()
                    UpdateDisplayedProjects()
                End If
                If _NewProjectWindow IsNot Nothing Then _NewProjectWindow.Close()
                Return
            End If
        Next
        Dim newProject As AxProject = New AxProject(tempTitle, NewProjectPath, True, NewProjectLogCopies, NewProjectLogCopiesPath)
        ' The project is registered with the manager first. It joins _AvailProjectsAll only when
        ' the switch is confirmed, and otherwise shows up in the list after the next UpdatePage.
        Dim newAxProject As AxProject_ViewModel = Globals.ProjectManager.AddProject(newProject, True)
        If Globals.ProjectManager.ConfirmProjectChange(newAxProject) Then
            newAxProject.SetProjectAsCurrent()
            _AvailProjectsAll.Add(newAxProject)
            UpdateDisplayedProjects()
        End If
        If _NewProjectWindow IsNot Nothing Then _NewProjectWindow.Close()
    End Sub
    ''' <summary>
    ''' Lets the user pick the new project's root folder, starting at the stored default.
    ''' </summary>
    Private Sub SelectNewProjectPath()
        Dim FBD As New Windows.Forms.FolderBrowserDialog With {
            .SelectedPath = Globals.Settings.ProjectRootPath
        }
        Dim Result As Windows.Forms.DialogResult = FBD.ShowDialog()
        If Result = Windows.Forms.DialogResult.OK Then
            ' A network share has no drive letter and counts as not fixed.
            Dim DI As DriveInfo = If(New Uri(FBD.SelectedPath).IsUnc, Nothing, New DriveInfo(IO.Directory.GetDirectoryRoot(FBD.SelectedPath)))
            ' Any UNC path or non-fixed drive, such as a removable or network drive, asks for
            ' confirmation. Answering No keeps the previous path.
            If DI Is Nothing OrElse Not DI.DriveType = DriveType.Fixed Then
                Dim msg As String = Globals.Settings.Strings.Dialog_FixedDriveAlert
                msg += Globals.MessageSeparator + Globals.Settings.Strings.Dialog_WishToContinueAnyway
                Dim Wnd As New Wnd_MsgBox(msg, MbButtons.YesNo, My.Application.MainWindow)
                Wnd.ShowDialog()
                If Wnd.Result = MbResult.No Then Return
            End If
            Dim tempPath As String = FBD.SelectedPath
            ' A trailing separator is added so the derived folder paths do not double it.
            ' NewDefaultPath compares strings exactly, so "X" and "X" plus separator count as
            ' different.
            If tempPath.Length > 1 Then
                If Not tempPath.Last = Globals.PathSeparator Then tempPath += Globals.PathSeparator
                NewProjectPath = tempPath
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same flow as SelectNewProjectPath, but it starts at and sets the log export folder.
    ''' </summary>
    Private Sub SelectNewProjectLogCopiesPath()
        Dim FBD As New Windows.Forms.FolderBrowserDialog With {
            .SelectedPath = Globals.Settings.LogExportPath
        }
        Dim Result As Windows.Forms.DialogResult = FBD.ShowDialog()
        If Result = Windows.Forms.DialogResult.OK Then
            ' A network share has no drive letter and counts as not fixed.
            Dim DI As DriveInfo = If(New Uri(FBD.SelectedPath).IsUnc, Nothing, New DriveInfo(IO.Directory.GetDirectoryRoot(FBD.SelectedPath)))
            If DI Is Nothing OrElse Not DI.DriveType = DriveType.Fixed Then
                Dim msg As String = Globals.Settings.Strings.Dialog_FixedDriveAlert
                msg += Globals.MessageSeparator + Globals.Settings.Strings.Dialog_WishToContinueAnyway
                Dim Wnd As New Wnd_MsgBox(msg, MbButtons.YesNo, My.Application.MainWindow)
                Wnd.ShowDialog()
                If Wnd.Result = MbResult.No Then Return
            End If
            Dim tempPath As String = FBD.SelectedPath
            If tempPath.Length > 1 Then
                If Not tempPath.Last = Globals.PathSeparator Then tempPath += Globals.PathSeparator
                NewProjectLogCopiesPath = tempPath
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the current root as the default. The settings are written to disk in ClosePage. The
    ''' notification then disables the command, because the values now match.
    ''' </summary>
    Private Sub SetNewProjectPathAsDefault()
        Globals.Settings.ProjectRootPath = NewProjectPath
        NotifyPropertyChanged(NameOf(NewDefaultPath))
    End Sub
    ''' <summary>
    ''' Same as SetNewProjectPathAsDefault, for the log export folder.
    ''' </summary>
    Private Sub SetNewProjectLogCopiesPathAsDefault()
        Globals.Settings.LogExportPath = NewProjectLogCopiesPath
        NotifyPropertyChanged(NameOf(NewDefaultLogPath))
    End Sub

    ''' <summary>
    ''' Single place that refreshes the three selection-dependent enabling properties.
    ''' </summary>
    Private Sub OnSelectedDataItems_TreeView_Changed()
        NotifyPropertyChanged(NameOf(BrowseEnabled))
        NotifyPropertyChanged(NameOf(SelectEnabled))
        NotifyPropertyChanged(NameOf(DeleteEnabled))
    End Sub


    ''' <summary>
    ''' The original extension is appended again to the new name, and any InvalidNameText is
    ''' replaced first. The rename is refused when a file already exists at the target path.
    ''' Resetting RootPath reloads the tree so the new name appears.
    ''' </summary>
    Private Sub RenameItem()
        Try
            Dim name As String = FileFolderUtilities.GetFileName(SelectedPath)
            Dim Wnd As New Wnd_UserInput(Globals.Settings.Strings.Dialog_RenameItem, name, My.Application.MainWindow)
            Wnd.ShowDialog()
            If Wnd.Result = MbResult.Apply Then
                If String.IsNullOrWhiteSpace(Wnd.OutputText) Then Return
                Dim tempString As String = Wnd.OutputText
                If Not String.IsNullOrWhiteSpace(tempString) Then
                    If tempString.Contains(Globals.InvalidNameText) Then tempString = tempString.Replace(Globals.InvalidNameText, Globals.NameReplacementText)
                    Dim dir As String = Path.GetDirectoryName(SelectedPath)
                    Dim ext As String = FileFolderUtilities.GetFileExtension(SelectedPath)
                    ' The new path keeps the item's current directory, so a rename never moves the
                    ' file.
                    Dim newPath As String = dir + Globals.PathSeparator + tempString + ext
                    If Not File.Exists(newPath) Then
                        Rename(SelectedPath, newPath)
                        FileFolderTree.RootPath = SelectedProject.ProjectPath
                    Else
                        Windows.MessageBox.Show(Globals.Settings.Strings.Dialog_FileAlreadyExists)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Asks for confirmation showing the full path, sends the file to the recycle bin, then reloads
    ''' the tree from the project root.
    ''' </summary>
    Private Sub DeleteItem()
        Dim Msg As String = Globals.Settings.Strings.Dialog_FileDeleteWarning + SelectedPath + Globals.Settings.Strings.Dialog_WishToContinue
        Dim Wnd As New Wnd_MsgBox(Msg, MbButtons.YesNo, My.Application.MainWindow)
        Wnd.ShowDialog()
        If Wnd.Result = MbResult.Yes Then
            Try
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(SelectedPath, UIOption.AllDialogs, RecycleOption.SendToRecycleBin)
            Catch ex As Exception

            End Try
            FileFolderTree.RootPath = SelectedProject.ProjectPath
        End If
    End Sub
    ''' <summary>
    ''' Paths containing ViewerFileMarker open in ViewerExecutable with the path quoted. Any other
    ''' file opens through the shell with its associated program.
    ''' </summary>
    Private Sub OpenItem()
        Try
            Using proc As New Process()
                If SelectedPath.Contains(Globals.ViewerFileMarker) Then
                    proc.StartInfo.FileName = Globals.ViewerExecutable
                    proc.StartInfo.Arguments = """" & SelectedPath & """"
                Else
                    proc.StartInfo.FileName = SelectedPath
                End If
                proc.StartInfo.UseShellExecute = True
                proc.StartInfo.RedirectStandardOutput = False
                proc.Start()
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs ArchiverExecutable with a target chosen in a save dialog. One selected item passes
    ''' SelectedPath with the single-item arguments. Several items pass every selected FullPath
    ''' joined by ArgumentSeparator. The process is not waited for, and its handle is passed to
    ''' Janitor.
    ''' </summary>
    Private Sub ExportItems()
        Try
            Dim name As String = FileFolderUtilities.GetFileName(SelectedPath)
            Using SFD As New Windows.Forms.SaveFileDialog
                SFD.Title = Globals.Settings.Strings.Dialog_ExportItems + name + Globals.QuoteMark
                SFD.InitialDirectory = FileFolderUtilities.GetFileRoot(SelectedPath)
                SFD.FileName = name
                SFD.Filter = Globals.ExportFilter
                If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Using proc As New Process
                        proc.StartInfo.FileName = Globals.ArchiverExecutable
                        ' This count matches the single-item test in Exportable, so the arguments
                        ' built here follow the same case that enabled the command.
                        If FileFolderTree.SelectedItems.Count = 1 Then
                            proc.StartInfo.Arguments = Globals.ArchiveSingleArguments + SelectedPath + Globals.ArchiveTargetArguments + SFD.FileName + Globals.QuoteMark
                        Else
                            Dim paths As New List(Of String)
                            For Each Item In FileFolderTree.SelectedItems
                                paths.Add(Item.Value.FullPath)
                            Next
                            proc.StartInfo.Arguments = Globals.ArchiveMultiArguments + String.Join(Globals.ArgumentSeparator, paths) + Globals.ArchiveTargetArguments + SFD.FileName + Globals.QuoteMark
                        End If
                        proc.StartInfo.UseShellExecute = True
                        proc.StartInfo.RedirectStandardOutput = False
                        proc.Start()
                        ' Disposing the Process object at End Using does not end the archiver.
                        ' Janitor gets the handle to deal with it later.
                        My.Application.Janitor.AddProcess(proc.Handle)
                    End Using
                    FileFolderTree.RootPath = SelectedProject.ProjectPath
                End If
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only selection changes in the tree matter here. They re-evaluate the file-level commands
    ''' that depend on SelectedPath and SelectedItems.
    ''' </summary>
    Private Sub FileFolderTree_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = Globals.TreeSelectedPathProperty Or e.PropertyName = Globals.TreeSelectedItemsProperty Then
            NotifyPropertyChanged(NameOf(EditEnabled))
            NotifyPropertyChanged(NameOf(Exportable))
        End If
    End Sub


    ''' <summary>
    ''' Clearing the selection first also clears the old IsSelected mark and the tree root. Projects
    ''' are then sorted into the two lists by ValidPath. The list is rebuilt before the current
    ''' project is selected, so that selection lands on a displayed item.
    ''' </summary>
    Friend Overrides Sub UpdatePage()
        Me.SelectedProject = Nothing
        _AvailProjectsAll.Clear()
        _LostProjects.Clear()
        For Each Project As AxProject_ViewModel In Globals.ProjectManager.Projects
            If Project.ValidPath Then
                _AvailProjectsAll.Add(Project)
            Else
                _LostProjects.Add(Project)
            End If
            Project.IsSelected = False
        Next
        NotifyPropertyChanged(NameOf(MissingProjects))
        UpdateDisplayedProjects()
        For Each Project In Globals.ProjectManager.Projects
            If Project.Current Then
                SelectProject(Project)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Saves settings, including any default paths set on this page. It then unhooks the tree's
    ''' PropertyChanged handler added in the constructor, so the tree no longer drives EditEnabled
    ''' and Exportable.
    ''' </summary>
    Friend Overrides Sub ClosePage(Optional force As Boolean = False)
        MyBase.ClosePage(force)
        Globals.Settings.Save(False)
        RemoveHandler FileFolderTree.PropertyChanged, AddressOf FileFolderTree_PropertyChanged
    End Sub


    Public Overloads ReadOnly Property SelectProjectCommand As ICommand
        Get
            Return _SelectProjectCommand
        End Get
    End Property
    Public ReadOnly Property ApplyProjectCommand As ICommand
        Get
            Return _ApplyProjectCommand
        End Get
    End Property
    Public ReadOnly Property DeleteProjectCommand As ICommand
        Get
            Return _DeleteProjectCommand
        End Get
    End Property
    Public ReadOnly Property CopyProjectCommand As ICommand
        Get
            Return _CopyProjectCommand
        End Get
    End Property
    Public ReadOnly Property NewProjectCommand As ICommand
        Get
            Return _NewProjectCommand
        End Get
    End Property
    Public ReadOnly Property CreateNewProjectCommand As ICommand
        Get
            Return _CreateNewProjectCommand
        End Get
    End Property
    Public ReadOnly Property SelectNewProjectPathCommand As ICommand
        Get
            Return _SelectNewProjectPathCommand
        End Get
    End Property
    Public ReadOnly Property SetPathAsDefaultCommand As ICommand
        Get
            Return _SetPathAsDefaultCommand
        End Get
    End Property
    Public ReadOnly Property SelectNewProjectLogCopiesPathCommand As ICommand
        Get
            Return _SelectNewProjectLogCopiesPathCommand
        End Get
    End Property
    Public ReadOnly Property SetExportPathAsDefaultCommand As ICommand
        Get
            Return _SetExportPathAsDefaultCommand
        End Get
    End Property
    Public ReadOnly Property RenameItemCommand As ICommand
        Get
            Return _RenameItemCommand
        End Get
    End Property
    Public ReadOnly Property DeleteItemCommand As ICommand
        Get
            Return _DeleteItemCommand
        End Get
    End Property
    Public ReadOnly Property OpenItemCommand As ICommand
        Get
            Return _OpenItemCommand
        End Get
    End Property
    Public ReadOnly Property ExportItemCommand As ICommand
        Get
            Return _ExportItemCommand
        End Get
    End Property

    ''' <summary>
    ''' Rejects Nothing and any parameter that is not a project view model, for example a click on
    ''' an empty list area.
    ''' </summary>
    Public Function SelectProjectEnabled(p As Object) As Boolean
        If p Is Nothing OrElse Not TypeOf p Is AxProject_ViewModel Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Enables copying only for a selected project whose folder exists.
    ''' </summary>
    Public ReadOnly Property BrowseEnabled As Boolean
        Get
            If SelectedProject Is Nothing OrElse Not SelectedProject.ValidPath Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' False for the project that is already current, so switching to it again is not offered.
    ''' </summary>
    Public ReadOnly Property SelectEnabled As Boolean
        Get
            If SelectedProject Is Nothing OrElse SelectedProject.Current OrElse Not SelectedProject.ValidPath Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The current project can never be deleted. Projects with a missing folder can, through the
    ''' registration-only branch of DeleteProject.
    ''' </summary>
    Public ReadOnly Property DeleteEnabled As Boolean
        Get
            If SelectedProject Is Nothing OrElse SelectedProject.Current Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property NewDefaultPath As Boolean
        Get
            If NewProjectPath = Globals.Settings.ProjectRootPath Then Return False
            Return True
        End Get
    End Property
    Public ReadOnly Property NewDefaultLogPath As Boolean
        Get
            If NewProjectLogCopiesPath = Globals.Settings.LogExportPath Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' File.Exists is false for folders and for an empty or Nothing path, so the file commands stay
    ''' off unless a file is selected.
    ''' </summary>
    Public ReadOnly Property EditEnabled As Boolean
        Get
            If Not File.Exists(SelectedPath) Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' With one selected item, that path must end with ExportFileExtension (case-insensitive).
    ''' Otherwise every selected item must. With no selected items the loop finds nothing and the
    ''' result is True, provided EditEnabled holds.
    ''' </summary>
    Public ReadOnly Property Exportable As Boolean
        Get
            Dim exp As Boolean = False
            If EditEnabled Then
                If FileFolderTree.SelectedItems.Count = 1 Then
                    If SelectedPath.ToLower.EndsWith(Globals.ExportFileExtension) Then
                        exp = True
                    End If
                Else
                    For Each Item In FileFolderTree.SelectedItems
                        If Not Item.Value.FullPath.ToLower.EndsWith(Globals.ExportFileExtension) Then Return False
                    Next
                    Return True
                End If
            End If
            Return exp
        End Get
    End Property

    Private ReadOnly _FileFolderTree As UC_FileFolderTreeView
    Public ReadOnly Property FileFolderTree As UC_FileFolderTreeView
        Get
            Return _FileFolderTree
        End Get
    End Property
    Public ReadOnly Property SelectedItems As Dictionary(Of TreeViewItem, FileExplorerItem)
        Get
            Return FileFolderTree.SelectedItems
        End Get
    End Property
    Public ReadOnly Property SelectedPath As String
        Get
            Return FileFolderTree.SelectedPath
        End Get
    End Property


    ''' <summary>
    ''' The tree is created here and owned by this page. Its PropertyChanged is hooked so that
    ''' selection changes update the file commands until ClosePage unhooks it.
    ''' </summary>
    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
        _FileFolderTree = New UC_FileFolderTreeView()
        AddHandler FileFolderTree.PropertyChanged, AddressOf FileFolderTree_PropertyChanged
    End Sub

End Class
