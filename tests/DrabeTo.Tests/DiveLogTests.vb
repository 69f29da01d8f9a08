Imports DecoLibrary

''' <summary>
''' A dive of a new diver and project, planned with the given depth and bottom time.
''' </summary>
Friend Module ReportDives

    Friend Function NewDive(firstname As String, depth As Double, bottomtime As Double, folder As String) As AxDive
        ' Config's constructor needs WPF (not on Mono): the settings at their field defaults.
        If A.D.GetAPP_Settings Is Nothing Then A.D.Settings = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Config)), Config)
        Dim diver As New AxEmployee With {.FirstName = firstname, .LastName = "Diver"}
        Dim d As New AxDive(diver, New DiveProject(Guid.NewGuid.ToString), folder)
        d.Outline.ApplyNewPlanningTemplate(New PlanningTemplate(TableFamily.USN, DepthUnit.FSW, depth, bottomtime, 1))
        Return d
    End Function

End Module

''' <summary>
''' The dive log PDF of a dive, drawn by DiveLog_Template2 into a PdfDocument as
''' AxDiveLog.CreatePDF does (CreatePDF names the file from StringUtilities' blanked date
''' formats, so it is written here to a named file), and read back.
''' </summary>
Public Class DiveLogTests

    <Fact>
    Public Sub DiveLog_HasTheDiverAndTheStagesOfTheDive()
        HiddenTable.Fill()
        ' Without readings the template logs a graphic error in a folder under My Documents whose
        ' name is hidden: its placeholder is made an invalid path, so no folder is left behind.
        Dim slot = Array.IndexOf(aaa.ado.CachedStrings, Template_Str.DocumentationGraphicError_DorvitorDatasDebug)
        aaa.ado.CachedStrings(slot) = "h" & ControlChars.NullChar
        Dim root = Path.Combine(Path.GetTempPath(), "drabeto-divelog-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Try
            Dim d = NewDive("Annika", 60, 50, root)
            Dim file = Path.Combine(root, "divelog.pdf")
            Dim doc As New PdfFileWriter.PdfDocument(PdfFileWriter.PaperType.Letter, False, PdfFileWriter.UnitOfMeasure.Inch, file)
            Dim dlt As New DiveLog_Template2(True, True, True)
            dlt.Draw(d, doc, 0)
            doc.CreateFile()
            dlt.Dispose()

            Using pdf = UglyToad.PdfPig.PdfDocument.Open(file)
                Assert.Equal(1, pdf.NumberOfPages)
                Dim text = String.Join(" ", pdf.GetPages().SelectMany(Function(p) p.GetWords()).Select(Function(w) w.Text))
                Assert.Contains("Annika", text)
                Dim stopStep = d.Outline.SelectedDecoSchedule.Steps(1)
                Assert.Contains(stopStep.Name & " " & stopStep.Gas & " " & stopStep.Depth, text)
            End Using
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

End Class
