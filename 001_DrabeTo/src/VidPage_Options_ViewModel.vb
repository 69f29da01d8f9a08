Imports VideoLibrary

''' <summary>
''' Page model of the video options: the renderer and the decoder the cameras use (VideoModule
''' VM_Renderer and VM_Decoder; a camera takes them when it is configured).
''' </summary>
Public Class VidPage_Options_ViewModel
    Inherits AxPageVM

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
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
