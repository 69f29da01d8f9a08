Imports System.Windows

' Older names of the objects A.AppState holds, used by files of other generations of the program.

''' <summary>
''' Settings and projects under their older names.
''' </summary>
Partial Public NotInheritable Class Globals

    Public Shared ReadOnly Property Settings As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

    Public Shared ReadOnly Property ProjectManager As ProjectManager
        Get
            Return A.AppState.GetProject
        End Get
    End Property

    Public Shared ReadOnly Property Main As ProjectManager
        Get
            Return A.AppState.GetProject
        End Get
    End Property

    ''' <summary>Separator of the project paths.</summary>
    Public Shared ReadOnly PathSeparator As Char = IO.Path.DirectorySeparatorChar
    ''' <summary>Subfolders of a project folder (appended to the project path): logs, videos, images.</summary>
    Public Shared ReadOnly LogFolderSuffix As String = PathSeparator & "Logs"
    Public Shared ReadOnly VideoFolderSuffix As String = PathSeparator & "Videos"
    Public Shared ReadOnly ImageFolderSuffix As String = PathSeparator & "Images"

End Class

Public NotInheritable Class AppGlobals

    Public Shared ReadOnly Property Settings As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

    Public Shared ReadOnly Property MainWindow As Window
        Get
            Return App.MainMenu
        End Get
    End Property

    ''' <summary>
    ''' The look of the program's charts (colours and font of a WinChart).
    ''' </summary>
    Public Shared ReadOnly Property GDIObjects As New PlotLibrary.ChartTemplate

End Class

''' <summary>
''' The settings (DDMSystem.GetInstance) and the main window (DDMApp.MainWindow) under their older names.
''' </summary>
Public NotInheritable Class DDMSystem

    Public Shared Function GetInstance() As Config
        Return A.AppState.GetAPP_Settings
    End Function

End Class

Public Module DDMApp

    Public ReadOnly Property MainWindow As Window
        Get
            Return App.MainMenu
        End Get
    End Property

End Module

Public Module AppForwarders

    ''' <summary>
    ''' The settings under the name gAxApp.
    ''' </summary>
    Public ReadOnly Property gAxApp As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

    ''' <summary>
    ''' The main window once shown (Config: MainWindow_View.MenuTabs()).
    ''' </summary>
    Public ReadOnly Property MainWindow_View As WndMain_View
        Get
            Return TryCast(App.MainMenu, WndMain_View)
        End Get
    End Property

    ''' <summary>
    ''' The view model of the main window (Config: MainWindow_ViewModel.IsFullScreen; VidMenu: gAxMainVM).
    ''' </summary>
    Public ReadOnly Property MainWindow_ViewModel As WndMain_ViewModel
        Get
            If MainWindow_View Is Nothing Then Return Nothing
            Return TryCast(MainWindow_View.DataContext, WndMain_ViewModel)
        End Get
    End Property

    Public ReadOnly Property gAxMainVM As WndMain_ViewModel
        Get
            Return MainWindow_ViewModel
        End Get
    End Property

    ''' <summary>
    ''' The depth meters of the sensors menu (Depthmeter_ViewModel); Config sets their unit. The
    ''' sensors menu hands its list on here.
    ''' </summary>
    Public Property Depthmeters As IEnumerable

End Module

''' <summary>
''' The settings under the name the live data charts use (DecoModule.Deco: default depth unit,
''' temperature unit).
''' </summary>
Public Module DecoModule

    Public ReadOnly Property Deco As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

End Module

''' <summary>
''' The settings under the name the dive log and the employees use (AppData.Settings()).
''' </summary>
Public NotInheritable Class AppData

    Public Shared Function Settings() As Config
        Return A.AppState.GetAPP_Settings
    End Function

End Class
