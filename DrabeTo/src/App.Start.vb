Imports System.Windows

''' <summary>
''' The start sequence and the navigator under its short name (App.DBG).
''' </summary>
Partial Public Class App

    ''' <summary>
    ''' The navigator of the main and video windows.
    ''' </summary>
    Public Shared ReadOnly Property DBG As PageNavigator
        Get
            Return A.AppState.Navigator
        End Get
    End Property

    Private Const SensorsFileName As String = "Sensors.xml"
    ''' <summary>
    ''' Folder of the Modbus devices' raw readings (CSV), in the data folder.
    ''' </summary>
    Private Const RawDataFolderName As String = "RawData"

    ''' <summary>
    ''' Settings, then the main window on the loading page, then the modules in the order the
    ''' loading page names them, then the dive menu, the dive dashboard and the main menu.
    ''' </summary>
    Private Async Sub App_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim cfg As New Config
        A.AppState.Settings = cfg
        cfg.LoadConfiguration()

        Dim nav As New PageNavigator
        A.AppState.Navigator = nav
        Dim loading As New LoadingMenu_ViewModel
        nav.ShowWindow(loading)

        loading.ProgressText = cfg.Strings.Main_Menu_LoadingSystemData
        loading.ProgressText = cfg.Strings.Main_Menu_LoadingLicenses
        LicenseLibrary.LicenseModule.LM_LoadLicenses(cfg.SerialKeys_NAS)

        loading.ProgressText = cfg.Strings.Main_Menu_LoadingProjects
        DataInterface.Initialize(DataDirectoryPath)

        loading.ProgressText = cfg.Strings.Main_Menu_LoadingSensors
        SensorsLibrary.SensorModule.SM_RawData = DataDirectoryPath & RawDataFolderName & IO.Path.DirectorySeparatorChar
        SensorsLibrary.SensorModule.SM_Initialize(Dispatcher, DataDirectoryPath & SensorsFileName)

        loading.ProgressText = cfg.Strings.Main_Menu_LoadingVideoSystem
        Await StartVideo_Async(cfg, nav.WndMain)

        loading.ProgressText = cfg.Strings.Main_Menu_LoadingActiveDives
        A.AppState.AtvDives = New ActiveDivesManager

        loading.ProgressText = cfg.Strings.Main_Menu_ApplicationReady
        nav.ShowDiveMenu()
        nav.ShowDive()

        If cfg.ServerActive Then A.LocalStreamServer.StartServer(cfg.ServerPort)
    End Sub

    ''' <summary>
    ''' However the program ends (CloseApp or the main window closed): the settings are saved, the
    ''' stream server and the sensors stopped. The processes kept by My.Application.Janitor end with
    ''' the program.
    ''' </summary>
    Private Sub App_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
        If A.AppState.Settings IsNot Nothing Then A.AppState.Settings.SaveConfiguration()
        A.LocalStreamServer.StopServer()
        SensorsLibrary.SensorModule.SM_Close()
    End Sub

End Class
