' Shows a file and folder tree rooted at the folder path given to the constructor, and offers
' rename, delete, open and export actions on the selected entry. The tree's PropertyChanged events
' come in through MyPropertyChanged. A change named Strings.Selecteditem re-raises Exportable and
' the command-availability name so bindings re-query state. All four commands share
' IsActionPossible, so they are enabled or disabled together and only for an existing file. Rename
' and Delete refresh the tree through UpdatePage. ClosePage detaches the handler added in the
' constructor, so tree events stop reaching this page once it is closed.
Imports System.ComponentModel
Imports System.Windows.Input



Public Class ProjectPage_Files_ViewModel
    Inherits AxPageVM


#Region "Variables, Localized"
    ''' <summary>
    ''' Root folder of the tree, kept so UpdatePage can assign it to the tree again on refresh.
    ''' </summary>
    Private _AssociatedFolderNotation As String
    Private _FileFolderTree As UC_FileFolderTreeView

#End Region


#Region "Properties and Commands"
    Public Overrides ReadOnly Property PageName As String

    Public ReadOnly Property FileFolderTree As UC_FileFolderTreeView
        Get
            Return _FileFolderTree
        End Get
    End Property

    ''' <summary>
    ''' Read straight from the tree on every access, so it reflects the current selection. It may be
    ''' Nothing, which Exportable checks for.
    ''' </summary>
    Public ReadOnly Property SelectedPath As String
        Get
            Return Me.FileFolderTree.SelectedPath
        End Get
    End Property

    ''' <summary>
    ''' True only when a path is selected and it ends with Strings.ProjectExportExtension, using a
    ''' case-sensitive comparison. A selected folder or a file with any other ending gives False.
    ''' </summary>
    Public ReadOnly Property Exportable As Boolean
        Get
            Dim SelectItemExportable As Boolean = False
            If Me.SelectedPath IsNot Nothing Then
                If Me.SelectedPath.EndsWith(Strings.ProjectExportExtension) Then
                    SelectItemExportable = True
                End If
            End If
            Return SelectItemExportable
        End Get
    End Property

    Public ReadOnly Property RenameItemCommand As ICommand
    Public ReadOnly Property DeleteItemCommand As ICommand
    Public ReadOnly Property OpenItemCommand As ICommand
    Public ReadOnly Property ExportItemCommand As ICommand
#End Region


#Region "Constructor and Functions"
    Public Sub New(ByVal menu As AxMenuVM, ByVal [path] As String)
        MyBase.New(menu)

        Me._PageName = My.DaltanorBase.Strings.Projects_Files_Pagename
        Me._AssociatedFolderNotation = path

        ' The handler is attached before RootPath is set, so property changes raised while the
        ' root loads already reach MyPropertyChanged.
        Me._FileFolderTree = New UC_FileFolderTreeView
        AddHandler Me._FileFolderTree.PropertyChanged, AddressOf Me.MyPropertyChanged
        Me.FileFolderTree.RootPath = Me._AssociatedFolderNotation

        Me._RenameItemCommand = New ConditionalCommand(AddressOf Me.Rename, AddressOf Me.IsActionPossible, Me, Strings.Exportable)
        Me._DeleteItemCommand = New ConditionalCommand(AddressOf Me.Delete, AddressOf Me.IsActionPossible, Me, Strings.Exportable)
        Me._OpenItemCommand = New ConditionalCommand(AddressOf Me.OpenFile, AddressOf Me.IsActionPossible, Me, Strings.Exportable)
        Me._ExportItemCommand = New ConditionalCommand(AddressOf Me.ExportFile, AddressOf Me.IsActionPossible, Me, Strings.Exportable)
    End Sub


    ''' <summary>
    ''' File.Exists returns False for Nothing, for directories and for paths that cannot be
    ''' accessed. So a selected folder, or no selection, disables every action.
    ''' </summary>
    Private Function IsActionPossible() As Boolean
        If System.IO.File.Exists(Me.SelectedPath) Then
            Return True
        Else
            Return False
        End If
    End Function


    Private Sub Rename()
        Try
            ' The current name is only the prefilled text of the input dialog. The new path is
            ' rebuilt below from the directory and the extension.
            Dim currentFIleName As String = FileFolderUtilities.GetFileName(Me.SelectedPath)


            Dim tmp_textInput As New Wnd_UserInput(Strings.Page_OnlyFiles_InputText, currentFIleName, My.Application.MainWindow)
            tmp_textInput.ShowDialog()

            ' Continues only if the dialog was applied with non-blank text. Cancelling or entering
            ' empty input leaves the file untouched.
            If tmp_textInput.Result = MbResult.Apply AndAlso Not String.IsNullOrWhiteSpace(tmp_textInput.OutputText) Then
                Dim newFIleName As String = tmp_textInput.OutputText

                If Not String.IsNullOrWhiteSpace(newFIleName) Then
                    ' Every occurrence of Strings.NotAllowedCreateLogicaleName is replaced by
                    ' Strings.Char_Underline before the name is used.
                    If newFIleName.Contains(Strings.NotAllowedCreateLogicaleName) Then
                        newFIleName = newFIleName.Replace(Strings.NotAllowedCreateLogicaleName, Strings.Char_Underline)
                    End If

                    ' The original extension is appended directly after the new name, so the user
                    ' cannot change it through this dialog. For example, directory C:\p, new name
                    ' b and extension .ext give C:\p\b.ext.
                    Dim dirName As String = System.IO.Path.GetDirectoryName(Me.SelectedPath)
                    Dim currentFileExtension As String = FileFolderUtilities.GetFileExtension(Me.SelectedPath)
                    Dim ExportPath As String = dirName & "\" & newFIleName & currentFileExtension

                    ' An existing target is never overwritten; the user gets a message instead and
                    ' nothing is renamed.
                    If Not System.IO.File.Exists(ExportPath) Then
                        FileSystem.Rename(Me.SelectedPath, ExportPath)
                        UpdatePage()
                    Else
                        System.Windows.MessageBox.Show(Strings.Page_OnlyFiles_FileExistsAlreadyMsg)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure from the dialog, the path helpers or the rename is reported with the
            ' exception text.
            System.Windows.MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub Delete()
        ' The confirmation message embeds the full selected path between two fixed fragments.
        Dim questionStr As String = Strings.Page_OnlyFiles_DeleteMessage_1part & Me.SelectedPath & Strings.Page_OnlyFiles_DeleteMessage_2part
        Dim tmp_Answer As New Wnd_MsgBox(questionStr, MbButtons.YesNo, My.Application.MainWindow)
        tmp_Answer.ShowDialog()
        If tmp_Answer.Result = MbResult.Yes Then
            Try
                ' With AllDialogs, the shell shows its own progress and confirmation dialogs, and
                ' cancelling there throws. Every exception here, cancel included, is swallowed,
                ' and the page is refreshed either way.
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(Me.SelectedPath, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            Catch ex As Exception
            End Try

            UpdatePage()
        End If
    End Sub


    Private Sub OpenFile()
        Try
            Using tmp_proc As New System.Diagnostics.Process
                ' A path containing Strings.Char_Blank is passed as the argument to
                ' Strings.FileName_Explorer. Any other path is started directly, so the shell
                ' opens it with its associated program.
                If Me.SelectedPath.Contains(Strings.Char_Blank) Then
                    tmp_proc.StartInfo.FileName = Strings.FileName_Explorer
                    tmp_proc.StartInfo.Arguments = Me.SelectedPath
                Else
                    tmp_proc.StartInfo.FileName = Me.SelectedPath
                End If

                tmp_proc.StartInfo.UseShellExecute = True
                tmp_proc.StartInfo.RedirectStandardOutput = False
                ' Disposing the Process object at the end of the Using block does not stop the
                ' started program. Start failures are ignored silently.
                tmp_proc.Start()
            End Using
        Catch ex As Exception

        End Try
    End Sub


    Private Sub ExportFile()
        Try
            Dim currentFIleName As String = FileFolderUtilities.GetFileName(Me.SelectedPath)

            Using tmp_SaveDialog As New System.Windows.Forms.SaveFileDialog
                tmp_SaveDialog.Title = Strings.Page_OnlyFiles_ChoosePath_1part & currentFIleName & Strings.Page_OnlyFiles_ChoosePath_2part
                ' The save dialog opens in the Desktop folder under the user profile.
                tmp_SaveDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Desktop"
                tmp_SaveDialog.Filter = Strings.Page_OnlyFiles_CopyFileFilter
                Dim dr As System.Windows.Forms.DialogResult = tmp_SaveDialog.ShowDialog()
                If dr = System.Windows.Forms.DialogResult.OK Then
                    Using xcopy As New System.Diagnostics.Process
                        xcopy.StartInfo.FileName = Strings.FileName_XCopy
                        ' The copy command line is built by splicing the source path and the
                        ' chosen file name between fixed fragments from Strings.
                        xcopy.StartInfo.Arguments = Strings.FileArguments_XCopy_1part & Me.SelectedPath & Strings.FileArguments_XCopy_2part & tmp_SaveDialog.FileName & Strings.Page_OnlyFiles_ChoosePath_2part
                        xcopy.StartInfo.UseShellExecute = True
                        xcopy.StartInfo.RedirectStandardOutput = False
                        xcopy.Start()
                        ' The handle is read while the Process object is still undisposed and is
                        ' handed to the Janitor. ExportFile returns without waiting for the copy
                        ' to finish.
                        My.Application.Janitor.AddProcess(xcopy.Handle)
                    End Using
                End If
            End Using
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message)
        End Try
    End Sub


    Private Sub MyPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only selection changes are forwarded; other property changes of the tree are ignored.
        If e.PropertyName = Strings.Selecteditem Then
            NotifyPropertyChanged(Strings.Exportable)
            NotifyPropertyChanged(Strings.IsActionPossibleCommand)
        End If
    End Sub


    ''' <summary>
    ''' Assigns the stored root path to the tree again, then raises FileFolderTree so bindings
    ''' re-read the tree.
    ''' </summary>
    Friend Overrides Sub UpdatePage()
        Me.FileFolderTree.RootPath = Me._AssociatedFolderNotation
        Me.NotifyPropertyChanged(Strings.FileFolderTree)
    End Sub


    ''' <summary>
    ''' The force flag is not used; closing only detaches the tree handler.
    ''' </summary>
    Friend Overrides Sub ClosePage(Optional force As Boolean = False)
        RemoveHandler Me._FileFolderTree.PropertyChanged, AddressOf Me.MyPropertyChanged
    End Sub
#End Region

End Class
