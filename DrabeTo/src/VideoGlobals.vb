Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Input
Imports VideoLibrary

''' <summary>
''' The cameras of the video module as view models (aCameras, also My.VideoDevices), kept in step
''' with VideoModule.VM_Cameras, and the older names the video pages use for the program's state (aDB, aContainer, GV.Settings).
''' </summary>
Public Module VideoGlobals

    Private ReadOnly _cameras As New ObservableCollection(Of Camera_ViewModel)

    ''' <summary>
    ''' Raised after aCameras has followed a change of the video module's camera list.
    ''' </summary>
    Public Event CameraListChanged As EventHandler

    Public ReadOnly Property aCameras As ObservableCollection(Of Camera_ViewModel)
        Get
            Return _cameras
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds aCameras from the video module's cameras; a camera already listed keeps its view model.
    ''' </summary>
    Friend Sub UpdateCameraList(sender As Object, e As EventArgs)
        Dim cams = VideoModule.VM_Cameras.ToList()
        For Each vm In _cameras.Where(Function(c) Not cams.Contains(c.Camera)).ToList()
            _cameras.Remove(vm)
        Next
        For Each cam In cams.Where(Function(c) Not _cameras.Any(Function(vm) vm.Camera Is c))
            _cameras.Add(New Camera_ViewModel(cam))
        Next
        RaiseEvent CameraListChanged(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Starts the video module: registers the ONVIF camera driver, hands the module the window that
    ''' receives device messages and the cameras of the settings, and opens them.
    ''' </summary>
    Friend Async Function StartVideo_Async(cfg As Config, window As Window) As Task
        OnvifRegistration.Register()
        VideoModule.VM_Handle = New Interop.WindowInteropHelper(window).EnsureHandle()
        VideoModule.VM_Addresses = CameraAddresses(cfg.SingleSerial, cfg.MultiSerial1, cfg.MultiSerial2, cfg.MultiSerial3, cfg.MultiSerial4)
        RemoveHandler VideoModule.VM_CamerasChanged, AddressOf UpdateCameraList
        AddHandler VideoModule.VM_CamerasChanged, AddressOf UpdateCameraList
        Await VideoModule.VM_Start_Async()
    End Function

    ''' <summary>
    ''' The cameras the settings name (the single view camera and the four slots), each once; an
    ''' ONVIF camera's serial number is its address.
    ''' </summary>
    Friend Function CameraAddresses(ParamArray serials As String()) As List(Of String)
        Return serials.Where(Function(s) Not String.IsNullOrWhiteSpace(s)).Distinct().ToList()
    End Function

    ''' <summary>
    ''' The settings under the name the video pages use.
    ''' </summary>
    Friend ReadOnly Property aDB As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

    ''' <summary>
    ''' The navigator as the video pages and windows see it (also GV.Settings).
    ''' </summary>
    Friend ReadOnly Property aContainer As New VideoContainer

    ''' <summary>
    ''' The window that hosts the video menu when it is not external: the main window.
    ''' </summary>
    Friend ReadOnly Property aVideoModuleWindow As WndMain_View
        Get
            Return aContainer.mainwindow
        End Get
    End Property

    ''' <summary>
    ''' Runs actions on the thread of the user interface.
    ''' </summary>
    Friend ReadOnly Property aInvoke As Threading.Dispatcher
        Get
            Return Application.Current.Dispatcher
        End Get
    End Property

    ''' <summary>
    ''' The program's version, shown in the title of the video window.
    ''' </summary>
    Friend ReadOnly Property ApplicationVersion As String
        Get
            Return GetType(VideoGlobals).Assembly.GetName().Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The navigator's video window state under the names of the video files.
    ''' </summary>
    Friend NotInheritable Class VideoContainer

        Private ReadOnly Property Navigator As PageNavigator
            Get
                Return App.DBG
            End Get
        End Property

        Public ReadOnly Property ExternalVideoMenu As Boolean
            Get
                Return Navigator.ExternalVideoMenu
            End Get
        End Property

        Public ReadOnly Property mainwindow As WndMain_View
            Get
                Return Navigator.WndMain
            End Get
        End Property

        Public ReadOnly Property DisplayVidWin As WndExternalVideo_View
            Get
                Return Navigator.WndVideo
            End Get
        End Property

        ''' <summary>
        ''' The video menu shown, in the external window or in the main window.
        ''' </summary>
        Public ReadOnly Property VideoMenu_ViewModel As VidMenu_ViewModel
            Get
                If ExternalVideoMenu Then Return TryCast(Navigator.CurrentVideoPage, VidMenu_ViewModel)
                Return TryCast(Navigator.CurrentPage, VidMenu_ViewModel)
            End Get
        End Property

        Public Sub SetWaitCursor(wait As Boolean)
            Mouse.OverrideCursor = If(wait, Cursors.Wait, Nothing)
        End Sub

    End Class

End Module

''' <summary>
''' The navigator's video window under the names of the snapshot text window (GV.Settings).
''' </summary>
Friend Module GV
    Friend ReadOnly Property Settings As VideoGlobals.VideoContainer
        Get
            Return aContainer
        End Get
    End Property
End Module

Namespace My
    ''' <summary>
    ''' The cameras under the names of the camera selector page.
    ''' </summary>
    Friend Module MyVideoDevices
        Friend ReadOnly Property VideoDevices As ObservableCollection(Of Camera_ViewModel)
            Get
                Return aCameras
            End Get
        End Property

        Friend Custom Event VideoDevicesChanged As EventHandler
            AddHandler(value As EventHandler)
                AddHandler CameraListChanged, value
            End AddHandler
            RemoveHandler(value As EventHandler)
                RemoveHandler CameraListChanged, value
            End RemoveHandler
            RaiseEvent(sender As Object, e As EventArgs)
            End RaiseEvent
        End Event
    End Module
End Namespace
