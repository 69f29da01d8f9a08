Imports DecoLibrary

''' <summary>
''' A dive of a new diver and project, planned with the given depth and bottom time.
''' </summary>
Friend Module ReportDives

    Friend Function NewDive(firstname As String, depth As Double, bottomtime As Double, folder As String) As AxDive
        ' Config's constructor needs WPF (not on Mono): the settings at their field defaults.
        If A.AppState.GetAPP_Settings Is Nothing Then A.AppState.Settings = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Config)), Config)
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
    Implements IDisposable

    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "drabeto-divelog-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        HiddenTable.Fill()
        ' Without readings the template logs a graphic error in a folder under My Documents whose
        ' name is hidden: its placeholder is made an invalid path, so no folder is left behind.
        Dim slot = Array.IndexOf(aaa.ado.CachedStrings, Template_Str.DocumentationGraphicError_DorvitorDatasDebug)
        aaa.ado.CachedStrings(slot) = "h" & ControlChars.NullChar
        Directory.CreateDirectory(_root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_root, True)
    End Sub

    ''' <summary>
    ''' Draws the log of d and returns the words of each page.
    ''' </summary>
    Private Function DrawLog(d As AxDive) As List(Of String)
        Dim file = Path.Combine(_root, "divelog.pdf")
        Dim doc As New PdfFileWriter.PdfDocument(PdfFileWriter.PaperType.Letter, False, PdfFileWriter.UnitOfMeasure.Inch, file)
        Dim dlt As New DiveLog_Template2(True, True, True)
        dlt.Draw(d, doc, 0)
        doc.CreateFile()
        dlt.Dispose()
        Using pdf = UglyToad.PdfPig.PdfDocument.Open(file)
            Return pdf.GetPages().Select(Function(p) String.Join(" ", p.GetWords().Select(Function(w) w.Text))).ToList()
        End Using
    End Function

    <Fact>
    Public Sub DiveLog_HasTheDiverAndTheStagesOfTheDive()
        Dim d = NewDive("Annika", 60, 50, _root)
        Dim pages = DrawLog(d)

        Assert.Equal(1, pages.Count)
        Assert.Contains("Annika", pages(0))
        Dim stopStep = d.Outline.SelectedDecoSchedule.Steps(1)
        Assert.Contains(stopStep.Name & " " & stopStep.Gas & " " & stopStep.Depth, pages(0))

        ' A time a moment short of a whole minute is written as that minute, not with 60 seconds.
        Assert.Equal(StringUtilities.TimeDoubleTS(3), StringUtilities.TimeDoubleTS(2.9999))
    End Sub

    <Fact>
    Public Sub DiveLog_MovesADescriptionTooLongForThePageToASecondPage()
        Dim d = NewDive("Annika", 60, 50, _root)
        d.Project.ProjectDescription = String.Join(" ", Enumerable.Range(1, 400).Select(Function(i) "word" & i))
        Dim pages = DrawLog(d)

        Assert.Equal(2, pages.Count)
        Assert.DoesNotContain("word1 ", pages(0))
        ' Once: the overflow page's contents are added to it only once.
        Assert.Equal(1, pages(1).Split(" "c).Count(Function(w) w = "word1"))
        Assert.Contains("word400", pages(1))
    End Sub

End Class
