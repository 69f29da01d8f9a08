Imports System.Windows.Input

''' <summary>
''' The main window's page and the menus it opens, through the navigator (A.AppState.Navigator).
''' </summary>
Partial Public Class WndMain_ViewModel

    ''' <summary>
    ''' The page shown in the main window.
    ''' </summary>
    Public ReadOnly Property CurrentPage As IPage
        Get
            Return A.AppState.Navigator.CurrentPage
        End Get
    End Property

    Public ReadOnly Property CanNavigateBack As Boolean
        Get
            Return A.AppState.Navigator.CanNavigateBack
        End Get
    End Property

    ''' <summary>
    ''' True while the video menu is in its own window.
    ''' </summary>
    Public ReadOnly Property ExternalVideoMenu As Boolean
        Get
            Return A.AppState.Navigator.ExternalVideoMenu
        End Get
    End Property

    Public ReadOnly Property BackCommand As ICommand = New SimpleCommand(Sub(p) A.AppState.Navigator.NavigateBack())
    Public ReadOnly Property HomeCommand As ICommand = New SimpleCommand(Sub(p) A.AppState.Navigator.NavigateMainMenu())

    ''' <summary>
    ''' Called by the navigator after it changed the page.
    ''' </summary>
    Friend Sub NotifyPageChanged()
        NotifyPropertyChanged(NameOf(CurrentPage))
        NotifyPropertyChanged(NameOf(CanNavigateBack))
        NotifyPropertyChanged(NameOf(ExternalVideoMenu))
    End Sub

    ''' <summary>
    ''' The menu-tabs setting changed: the window and the menu shown lay their tabs out again.
    ''' </summary>
    Friend Sub NotifyMenuTabs()
        NotifyPropertyChanged(NameOf(IsMenuTabs))
        Dim menu = TryCast(CurrentPage, AxMenuVM)
        If menu IsNot Nothing Then
            menu.NotifyPropertyChanged(NameOf(AxMenuVM.IsMenuTabs))
            menu.NotifyPropertyChanged(NameOf(AxMenuVM.HideTabs))
        End If
    End Sub

    Friend Sub OpenFoldersMenu()
        A.AppState.Navigator.NavigateMain(New FoldersMenu_ViewModel)
    End Sub

    Friend Sub OpenDiveMenu()
        A.AppState.Navigator.NavigateDive()
    End Sub

    Friend Sub OpenArchivedDivesMenu()
        A.AppState.Navigator.NavigateMain(New ArchivedDivesMenu_ViewModel)
    End Sub

    Friend Sub OpenVideoMenu()
        A.AppState.Navigator.NavigateVideo()
    End Sub

    Friend Sub OpenBusinessMenu()
        A.AppState.Navigator.NavigateMain(New BusinessMenu_ViewModel)
    End Sub

    Friend Sub OpenSensorsMenu()
        A.AppState.Navigator.NavigateMain(New SensorsMenu_ViewModel)
    End Sub

    Friend Sub OpenOptionsMenu()
        A.AppState.Navigator.NavigateMain(New OptionsMenu_ViewModel)
    End Sub

    ''' <summary>
    ''' Moves the video menu into its own window.
    ''' </summary>
    Friend Sub OpenVideoWindow()
        A.AppState.Navigator.NavigateVideoExternal()
    End Sub

    Friend Sub GoToDiveMenu()
        A.AppState.Navigator.NavigateDive()
    End Sub

End Class
