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
            ' Registers a depth meter at address 7, which the restored channel must resolve to. It
            ' is removed in Finally so later tests do not see it.
            Dim dm = SM_AddDepthmeter(7, "DM7")
            Dim plot As New DataPlot With {.ID = "P1", .Name = "Bell"}
            Dim ch As New DataPlot.DataObject(dm, 2) With {.Color = Color.Blue}
            ch.Log = True
            plot.Objects.Add(ch)
            ' One store writes the plot and a second store on the same folder reads it, so the
            ' channel comes back from the file.
            Call New XmlFile_DataPlots(root).Add(plot)

            Dim restored = New XmlFile_DataPlots(root).GetAll().Single()
            Assert.Equal("Bell", restored.Name)
            Dim o = restored.Objects.Single()
            ' The restored channel points at the registered sensor object itself.
            Assert.Same(dm, o.Sensor)
            Assert.Equal(CByte(2), o.Channel)
            Assert.True(o.Log)
            ' Colors are compared by ARGB value, because Color equality also compares names.
            Assert.Equal(Color.Blue.ToArgb, o.Color.ToArgb)
            restored.StopsAndResets()
            plot.StopsAndResets()
        Finally
            SM_RemoveDepthmeter(7)
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub GasAnalyzerPressureInKilopascalOrMillibar_IsPlottedAsItsValueInBar()
        SensorsTests.DefaultSettings()
        Dim ga As New GasAnalyzer(9)
        ga.Apply(New GasAnalyzer_Data With {.Unit1 = LanguagePack.PressureUnitKiloPascal, .Unit2 = LanguagePack.PressureUnitMilliBar})
        Dim oneBar = DecoLibrary.DecoConversionUtilities.BarToDepthConverter(DecoModule.Deco.DefaultDepthUnit)
        ' 100 kPa and 1000 mbar are each one bar, so both points must sit at the one-bar value in
        ' the default depth unit.
        For Each reading In {(Channel:=1, Value:=100.0), (Channel:=2, Value:=1000.0)}
            Dim ch As New DataPlot.DataObject(ga, CByte(reading.Channel))
            ch.Data.Add(New DataPlot.DataPoint With {.Value = reading.Value, .Time = Now})
            ch.ReDrawSeries()
            Assert.Equal(oneBar, ch.Series.Points.Single().Y, 9)
        Next
    End Sub

End Class
