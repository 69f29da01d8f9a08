Imports System.Drawing
Imports SensorsLibrary

''' <summary>
''' A live chart setup saved to the data plots file and restored with its channels.
''' </summary>
Public Class DataPlotTests

    <Fact>
    Public Sub ChartSetup_IsSavedAndRestoredWithItsChannels()
        HiddenTable.Fill()
        Dim root = Path.Combine(Path.GetTempPath(), "drabeto-plots-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Try
            Dim dm = SM_AddDepthmeter(7, "DM7")
            Dim plot As New DataPlot With {.ID = "P1", .Name = "Bell"}
            Dim ch As New DataPlot.DataObject(dm, 2) With {.Color = Color.Blue}
            ch.Log = True
            plot.Objects.Add(ch)
            Call New XmlFile_DataPlots(root).Add(plot)

            Dim restored = New XmlFile_DataPlots(root).GetAll().Single()
            Assert.Equal("Bell", restored.Name)
            Dim o = restored.Objects.Single()
            Assert.Same(dm, o.Sensor)
            Assert.Equal(CByte(2), o.Channel)
            Assert.True(o.Log)
            Assert.Equal(Color.Blue.ToArgb, o.Color.ToArgb)
            restored.StopsAndResets()
            plot.StopsAndResets()
        Finally
            SM_RemoveDepthmeter(7)
            Directory.Delete(root, True)
        End Try
    End Sub

End Class
