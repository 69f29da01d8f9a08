Imports ClosedXML.Excel

''' <summary>
''' The statistics export: one row per dive.
''' </summary>
Public Class StatsReportTests

    <Fact>
    Public Sub Export_WritesOneRowPerDive()
        ' The hidden text table gets its placeholders before the export runs and the TS texts
        ' below are compared.
        HiddenTable.Fill()
        Dim xlsx = Path.Combine(Path.GetTempPath(), "drabeto-stats-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            ' Two dives give one bold header row plus one row each, so the last used row is 3.
            Dim dives = {NewDive("Annika", 60, 50, Path.GetTempPath()), NewDive("Bruno", 51, 41, Path.GetTempPath())}
            StatsReport2.Export(dives, xlsx)

            Using wb As New XLWorkbook(xlsx)
                Dim ws = wb.Worksheets.First()
                Assert.Equal(3, ws.LastRowUsed().RowNumber())
                Assert.Equal(TS.Diver, ws.Cell(1, 3).GetString())
                Assert.True(ws.Cell(1, 3).Style.Font.Bold)
                Assert.Equal(dives(0).Diver.Name, ws.Cell(2, 3).GetString())
                Assert.Equal(dives(1).Diver.Name, ws.Cell(3, 3).GetString())
                ' Column 14 holds each dive's deco state: the first dive is expected in deco, the
                ' second without.
                Assert.Equal(TS.InDeco, ws.Cell(2, 14).GetString())
                Assert.Equal(TS.NoDeco, ws.Cell(3, 14).GetString())
            End Using
        Finally
            ' The file is deleted only if it exists, since the export may fail before writing it.
            If File.Exists(xlsx) Then File.Delete(xlsx)
        End Try
    End Sub

End Class
