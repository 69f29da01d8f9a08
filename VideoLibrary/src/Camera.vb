Namespace VideoLibrary
''' <summary>
''' One camera of the video module: its serial number (the address it was opened with), its
''' settings and the device driver that does the work.
''' </summary>
Public Class Camera
    Public Structure UserSettings
        Public Standard As VideoStandard
        Public Decoder As VideoDecoder
        Public Ratio As VideoRatio
        Public Preview As VideoPreview
        Public Quality As VideoQuality
        Public Renderer As VideoRenderer
        Public Channel As Integer
        Public Endpoint As String
    End Structure

    Private ReadOnly _device As IVideoDevice
    Private _settings As UserSettings

    Public ReadOnly Property SerialNumber As String

    Public Property DeviceName As String
        Get
            Return _device.DeviceName
        End Get
        Set(value As String)
            _device.DeviceName = value
        End Set
    End Property

    Public ReadOnly Property Settings As UserSettings
        Get
            Return _settings
        End Get
    End Property

    Public ReadOnly Property Status As CameraStatus
        Get
            Return _device.CameraStatus
        End Get
    End Property

    Public ReadOnly Property IsStreamingOnline As Boolean
        Get
            Return _device.GetTargetStatus_OnlineStreaming()
        End Get
    End Property

    Public Sub New(device As IVideoDevice, serial As String)
        _device = device
        SerialNumber = serial
        _device.DeviceName = serial
    End Sub

    ''' <summary>
    ''' Opens the device and applies its default settings with the module's renderer and decoder.
    ''' </summary>
    Friend Sub Initialize()
        _device.InitializeDevice()
        _settings = _device.GetDefaultSettings()
        Dim bitrate As Integer
        Dim channel As Byte
        Dim avde As Boolean
        _device.SetConfig(_settings, bitrate, channel, avde)
    End Sub

    Friend Sub Close()
        _device.CloseDevice()
    End Sub

    Public Function RebootAsync() As Task
        Return Task.Run(Sub() _device.RebootDevice())
    End Function

    Public Function StartLocalStreamAsync() As Task
        Return Task.Run(Sub() _device.StartStreamLocal())
    End Function

    Public Function StopLocalStreamAsync() As Task
        Return Task.Run(Sub() _device.StopStreamLocal())
    End Function

    ''' <summary>
    ''' Saves the picture shown in the preview to path and returns it.
    ''' </summary>
    Public Function TakeSnapshot(path As String) As System.Windows.Media.Imaging.BitmapImage
        Return _device.TakeSnapshot(path)
    End Function

    ''' <summary>
    ''' Draws the preview into the window handle, in rect.
    ''' </summary>
    Public Sub RedrawPreview(handle As IntPtr, rect As System.Drawing.Rectangle)
        _device.RedrawPreview(handle, rect)
    End Sub

    Public Sub StartPreview()
        _device.StartPreview()
    End Sub

    Public Sub StopPreview()
        _device.StopPreview()
    End Sub

    Public Sub StartStreamOnline()
        _device.StartStreamOnline()
    End Sub

    Public Sub StopStreamOnline()
        _device.StopStreamOnline()
    End Sub

    ''' <summary>
    ''' The next block of the local stream. size 1 means no data yet, 0 the end of the stream.
    ''' </summary>
    Public Sub GetVideoData(ByRef count As UInteger, ByRef frame As Byte(), ByRef size As Integer)
        _device.GetVideoData(count, frame, size)
    End Sub
End Class
End Namespace
