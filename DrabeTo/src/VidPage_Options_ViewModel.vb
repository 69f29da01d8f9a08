Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports VideoLibrary

''' <summary>
''' Page model of the video options: the renderer and the decoder the cameras use (VideoModule
''' VM_Renderer and VM_Decoder; a camera takes them when it is configured), and the cameras of the
''' video module: one is added by its address, entered in the address dialog, or removed.
''' </summary>
Public Class VidPage_Options_ViewModel
    Inherits AxPageVM

    Private ReadOnly _addCameraCommand As New SimpleCommand(Sub(p) AddCamera())
    Private ReadOnly _removeCameraCommand As New ConditionalCommand(Sub(p) RemoveCamera(CType(p, Camera_ViewModel)), Function(p) TypeOf p Is Camera_ViewModel)

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Public ReadOnly Property Cameras As ObservableCollection(Of Camera_ViewModel)
        Get
            Return aCameras
        End Get
    End Property

    Public ReadOnly Property AddCameraCommand As ICommand
        Get
            Return _addCameraCommand
        End Get
    End Property

    Public ReadOnly Property RemoveCameraCommand As ICommand
        Get
            Return _removeCameraCommand
        End Get
    End Property

    Private Async Sub AddCamera()
        Dim dialog As New Wnd_NewIP(aDB.Strings.Dialog_VideoModule_Name, False)
        dialog.ShowDialog()
        If dialog.Result = MbResult.Apply Then Await VideoModule.VM_AddCamera_Async(dialog.OutputIP)
    End Sub

    Private Async Sub RemoveCamera(cam As Camera_ViewModel)
        Await VideoModule.VM_RemoveCamera_Async(cam.Camera)
    End Sub

    Public Overrides ReadOnly Property PageName As String
        Get
            Return aDB.Strings.Video_Options_Pagename
        End Get
    End Property

    Public ReadOnly Property Renderers As VideoRenderer() = CType([Enum].GetValues(GetType(VideoRenderer)), VideoRenderer())
    Public ReadOnly Property Decoders As VideoDecoder() = CType([Enum].GetValues(GetType(VideoDecoder)), VideoDecoder())

    Public Property Renderer As VideoRenderer
        Get
            Return VideoModule.VM_Renderer
        End Get
        Set(value As VideoRenderer)
            VideoModule.VM_Renderer = value
            NotifyPropertyChanged(NameOf(Renderer))
        End Set
    End Property

    Public Property Decoder As VideoDecoder
        Get
            Return VideoModule.VM_Decoder
        End Get
        Set(value As VideoDecoder)
            VideoModule.VM_Decoder = value
            NotifyPropertyChanged(NameOf(Decoder))
        End Set
    End Property

End Class
