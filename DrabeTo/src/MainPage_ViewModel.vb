''' <summary>
''' Backs the main menu page. Each command forwards either to a matching Open…Menu call on the main
''' window view model or to closing the app, all reached through A.AppState. Two commands are
''' conditional: the video menu opens only while the external video menu flag is off, and closing
''' the app is allowed only in full screen. The project and both flags are read live from A.AppState
''' rather than stored.
''' </summary>
Public Class MainPage_ViewModel
    Inherits AxPageVM

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

#Region " VIEWMODEL PROPERTIES "
    Public Overrides ReadOnly Property PageName As String
        Get
            ' Read from the app settings on every access, so a changed title string is picked up
            ' the next time the binding reads it.
            Return A.AppState.GetAPP_Settings.Strings.Main_Menu_Title
        End Get
    End Property

    ''' <summary>
    ''' These properties read through A.AppState on every access and keep no copy. Each value reflects what
    ''' A.AppState holds at that moment.
    ''' </summary>
    Public ReadOnly Property Project As AxProject
        Get
            Return A.AppState.GetProject.MyProject
        End Get
    End Property

    Public ReadOnly Property ExternalVideoMenu As Boolean
        Get
            Return A.AppState.GetMainWindowVM.ExternalVideoMenu
        End Get
    End Property

    Public ReadOnly Property IsFullScreen As Boolean
        Get
            Return A.AppState.GetAPP_Settings.IsFullScreen
        End Get
    End Property
#End Region

#Region "COMMANDS"
Public ReadOnly Property OpenFoldersMenuCommand As System.Windows.Input.ICommand = New SimpleCommand(AddressOf OpenFoldersMenu_Action)
Public ReadOnly Property OpenDiveMenuCommand As System.Windows.Input.ICommand = New SimpleCommand(AddressOf OpenDiveMenu_Action)
Public ReadOnly Property OpenArchivedDivesMenuCommand As System.Windows.Input.ICommand = New SimpleCommand(AddressOf OpenArchivedDivesMenu_Action)
''' <summary>
''' This command is enabled only while ExternalVideoMenu is False. Its enabled state is re-read from
''' A.AppState each time the command is evaluated.
''' </summary>
Public ReadOnly Property OpenVideoMenuCommand As System.Windows.Input.ICommand = New ConditionalCommand(AddressOf OpenVideoMenu_Action, Function() Not ExternalVideoMenu, Me, aRes.Word_ExternalVideoPlayerApp)
Public ReadOnly Property OpenBusinessMenuCommand As System.Windows.Input.ICommand = New SimpleCommand(AddressOf OpenBusinessMenu_Action)
Public ReadOnly Property OpenSensorsMenuCommand As System.Windows.Input.ICommand = New SimpleCommand(AddressOf OpenSensorsMenu_Action)
Public ReadOnly Property OpenOptionsMenuCommand As System.Windows.Input.ICommand = New SimpleCommand(AddressOf OpenOptionsMenu_Action)
''' <summary>
''' Like the video command, it passes Me and a resource word along with its condition; here the
''' condition is IsFullScreen, which is re-read from the app settings each time it is evaluated.
''' </summary>
Public ReadOnly Property CloseAppCommand As System.Windows.Input.ICommand = New ConditionalCommand(AddressOf CloseApp_Action, Function() IsFullScreen, Me, aRes.Word_FullScreen)
#End Region

#Region "COMMANDS ACTIONS"
Private Sub CloseApp_Action()
    A.AppState.CloseApp
End Sub
Private Sub OpenFoldersMenu_Action()
    ' These actions take no argument and do nothing themselves; which menu opens, and how, is left
    ' entirely to the main window view model.
    A.AppState.GetMainWindowVM.OpenFoldersMenu
End Sub
Private Sub OpenDiveMenu_Action()
    A.AppState.GetMainWindowVM.OpenDiveMenu
End Sub
Private Sub OpenArchivedDivesMenu_Action()
    A.AppState.GetMainWindowVM.OpenArchivedDivesMenu
End Sub
Private Sub OpenVideoMenu_Action()
    A.AppState.GetMainWindowVM.OpenVideoMenu
End Sub
Private Sub OpenBusinessMenu_Action()
    A.AppState.GetMainWindowVM.OpenBusinessMenu
End Sub
Private Sub OpenSensorsMenu_Action()
    A.AppState.GetMainWindowVM.OpenSensorsMenu
End Sub
Private Sub OpenOptionsMenu_Action()
    A.AppState.GetMainWindowVM.OpenOptionsMenu
End Sub
#End Region

End Class
