Imports System.Drawing
Imports System.IO
Imports VideoLibrary
Imports Xunit

Public Class VideoModuleTests
    <Fact>
    Public Async Function AddressesGiveNoCameraWhileNoDriverIsRegistered() As Task
        ' With VM_OnvifFactory set to Nothing, starting on a listed address is expected to add no
        ' camera and raise no VM_CamerasChanged event.
        VideoModule.VM_OnvifFactory = Nothing
        VideoModule.VM_Addresses = New List(Of String) From {"127.0.0.1"}
        Dim changes As Integer = 0
        Dim handler As EventHandler = Sub(s, e) changes += 1
        AddHandler VideoModule.VM_CamerasChanged, handler
        Try
            Await VideoModule.VM_Start_Async()

            Assert.Empty(VideoModule.VM_Cameras)
            Assert.Equal(0, changes)
            Assert.False(StreamControl.IsStreaming)
        Finally
            ' The handler is removed in Finally because the event belongs to the module and is
            ' shared by every test in the process.
            RemoveHandler VideoModule.VM_CamerasChanged, handler
        End Try
    End Function

    <Fact>
    Public Async Function ACameraWhoseDriverCannotBeOpenedIsLeftOut() As Task
        ' The factory throws for every address, and the add is expected to return Nothing instead
        ' of passing the exception on.
        VideoModule.VM_OnvifFactory = Function(handle As IntPtr, address As String) As IVideoDevice
                                          Throw New InvalidOperationException("no camera at " & address)
                                      End Function
        Try
            Dim cam = Await VideoModule.VM_AddCamera_Async("127.0.0.9")

            Assert.Null(cam)
            Assert.Empty(VideoModule.VM_Cameras)
        Finally
            VideoModule.VM_OnvifFactory = Nothing
        End Try
    End Function

    <Fact>
    Public Sub OverlayChangesAreSeenUntilTheDeviceHasAppliedThem()
        Dim overlays As New Overlays()
        overlays.TxtOSD.DiverText = "Diver A"
        overlays.TxtOSD.DiverTextEnabled = True
        ' The clone stands for the settings the device last applied. Equals compares content, so
        ' changing the text makes the two differ.
        Dim applied As Overlays.BasicTxt = overlays.TxtOSD.Clone()
        Assert.True(overlays.TxtOSD.Equals(applied))
        overlays.TxtOSD.DiverText = "Diver B"
        Assert.False(overlays.TxtOSD.Equals(applied))

        Dim item As New Overlays.AdvancedTxt()
        ' ChangeStatus(False) clears Modified, and a later property change sets it again.
        item.ChangeStatus(False)
        item.Type = VideoOSDType.OSD_Date
        Assert.True(item.Modified)
        item.ChangeStatus(False)
        Assert.False(item.Modified)
    End Sub

    <Fact>
    Public Sub SnapshotPixelsAreSavedTheRightWayUp()
        ' Two rows of 4-byte BGRX pixels, bottom row first as a device-independent bitmap holds them.
        Dim data As Byte() = {0, 0, 255, 0, 0, 0, 255, 0,
                              255, 0, 0, 0, 255, 0, 0, 0}
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".bmp")
        Try
            Utilities.SaveImageUncompressed(data, path, 2, 2, 4, False)
            Using bmp As New Bitmap(path)
                ' The top-left pixel comes from the second data row, blue in BGRX order, and the
                ' bottom-right pixel comes from the first row, red.
                Assert.Equal(Color.FromArgb(255, 0, 0, 255), bmp.GetPixel(0, 0))
                Assert.Equal(Color.FromArgb(255, 255, 0, 0), bmp.GetPixel(1, 1))
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub RecordingIsCutIntoSegmentsAndMutedAudioIsLeftOut()
        ' 5000 becomes the UDP input port. With the fourth argument 0, the raw s16le audio input
        ' is expected to be left out, and 600 is the segment length in seconds.
        Dim args As String = Utilities.SerializeFFMPEGArguments(5000, New List(Of String) From {"C:\rec\%Y-%m-%d-cam.ts", "udp://127.0.0.1:6000"}, 600, 0, 8000)

        Assert.Contains("-i udp://127.0.0.1:5000", args)
        Assert.DoesNotContain("s16le", args)
        ' The file output is cut into 600-second segments whose names strftime fills from the date
        ' pattern, while the UDP output gets one plain MPEG-TS stream.
        Assert.Contains("-f segment -segment_format mpegts -strftime 1 -reset_timestamps 1 -segment_time 600 ""C:\rec\%Y-%m-%d-cam.ts""", args)
        Assert.Contains("-f mpegts ""udp://127.0.0.1:6000""", args)
    End Sub
End Class
