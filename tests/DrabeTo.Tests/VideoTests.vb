Imports System.Drawing

''' <summary>
''' The video area's rules that run without a camera or a window: which cameras the settings open
''' at start, the preview kept on while a page shows a camera, the time stamp put on a snapshot.
''' </summary>
Public Class VideoTests

    <Fact>
    Public Sub TheSettingsOpenEachNamedCameraOnce()
        Dim addresses = DrabeTo.VideoGlobals.CameraAddresses("127.0.0.2", Nothing, "127.0.0.3", "", "127.0.0.2")

        Assert.Equal({"127.0.0.2", "127.0.0.3"}, addresses.ToArray())
    End Sub

    <Fact>
    Public Sub ThePreviewRunsUntilTheLastPageShowingTheCameraLetsGo()
        Dim cam As New DrabeTo.Camera_ViewModel(Nothing)
        Dim singleView As New Object, multiView As New Object

        cam.SetSelection(singleView)
        cam.SetSelection(multiView)
        cam.SetSelection(multiView)
        cam.ReleaseSelection(singleView)
        Assert.True(cam.StreamPreview)
        cam.ReleaseSelection(multiView)
        Assert.False(cam.StreamPreview)
    End Sub

    <Fact>
    Public Sub TheTimeStampIsWrittenAtThePlaceSetInPercentAndKeptInsideThePicture()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bmp")
        Using bmp As New Bitmap(200, 100)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.Black)
            End Using
            bmp.Save(path)
        End Using
        Try
            DrabeTo.SnapshotText.WriteText(path, "12:00", 100, 0, 20)

            Using bmp As New Bitmap(path)
                Dim lit = Function(x0 As Integer, x1 As Integer) Enumerable.Range(x0, x1 - x0).Any(Function(x) Enumerable.Range(0, 30).Any(Function(y) bmp.GetPixel(x, y).R > 128))
                Assert.True(lit(100, 200))
                Assert.False(lit(0, 100))
            End Using
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

End Class
