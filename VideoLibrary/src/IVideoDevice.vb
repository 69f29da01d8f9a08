Namespace VideoLibrary
''' <summary>
''' A camera driver. Status getters: Current is what the device does now, Target is what was asked.
''' </summary>
Public Interface IVideoDevice
    ReadOnly Property CameraStatus As CameraStatus
    ''' <summary>
    ''' Camera's constructor sets this to the serial number (the address the camera was opened
    ''' with), and Camera.DeviceName reads and writes it straight through.
    ''' </summary>
    Property DeviceName As String
    Property FileTime As Integer

    Function GetCurrentStatus_Previewing() As Boolean
    Function GetCurrentStatus_Recording() As Boolean
    Function GetCurrentStatus_LocalStreaming() As Boolean
    Function GetCurrentStatus_OnlineStreaming() As Boolean
    Function GetCurrentStatus_AudioPreviewing() As Boolean
    Function GetTargetStatus_Previewing() As Boolean
    Function GetTargetStatus_Recording() As Boolean
    Function GetTargetStatus_LocalStreaming() As Boolean
    ''' <summary>
    ''' Camera.IsStreamingOnline, and so StreamControl.IsStreaming, read this target status. They
    ''' report what was asked for, which can differ from GetCurrentStatus_OnlineStreaming while the
    ''' device is still changing over.
    ''' </summary>
    Function GetTargetStatus_OnlineStreaming() As Boolean
    Function GetTargetStatus_AudioPreviewing() As Boolean

    ''' <summary>
    ''' Camera.Initialize calls InitializeDevice, then GetDefaultSettings, then SetConfig, in that
    ''' order, on a worker thread. An exception from any of them keeps the camera out of the
    ''' module's list.
    ''' </summary>
    Sub InitializeDevice()
    Function GetDefaultSettings() As Camera.UserSettings
    ''' <summary>
    ''' Camera passes fresh zeroed locals for br, ch and avde and ignores what comes back in them.
    ''' usersettings is ByRef, so any change the driver makes is kept in the camera's stored
    ''' settings.
    ''' </summary>
    Sub SetConfig(ByRef usersettings As Camera.UserSettings, ByRef br As Integer, ByRef ch As Byte, ByRef avde As Boolean)
    Sub GetInfo(ByRef inputtype As VideoInputTypes, ByRef res_prev As String, ByRef res_rec As String, ByRef validrecording As Boolean)
    ''' <summary>
    ''' VideoModule removes the camera from its list first and then runs this through Camera.Close
    ''' on a worker thread.
    ''' </summary>
    Sub CloseDevice()
    Sub RebootDevice()
    Function FirmwareUpdate() As Boolean

    Sub RedrawPreview(handle As IntPtr, rect As System.Drawing.Rectangle)
    Sub SetRecordPath(ByRef path As String)
    Sub SetStreamPath(ByRef path As String)
    Sub StartPreview()
    Sub StopPreview()
    Sub StartRecord(muteaudio As Boolean)
    Sub StopRecord()
    Sub StartStreamLocal()
    Sub StopStreamLocal()
    Sub StartStreamOnline()
    Sub StopStreamOnline()
    Sub StartAudioPreview()
    Sub StopAudioPreview()
    Function TakeSnapshot(ByRef path As String) As System.Windows.Media.Imaging.BitmapImage

    Sub ApplyColor(clr As ColorParameter)
    Sub ApplyBlackAndWhite()
    Sub ApplyTextOverlay(overlays As Overlays, errormsg As String)
    Sub ApplyImageOverlay(imageosd As Overlays.Image)

    Function GetAudioGain() As Byte
    Sub SetAudioGain(value As Byte)
    Sub GetAudioVisualData(ByRef bytesPerPoint As Byte, ByRef data As Byte(), ByRef size As Integer)
    Sub GetVideoData(ByRef count As UInteger, ByRef frame As Byte(), ByRef size As Integer)
End Interface
End Namespace
