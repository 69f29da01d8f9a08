''' <summary>
''' The entry points AxDiveLog calls: Draw lays out the whole dive log of one dive into the
''' document, Dispose releases the images made while drawing.
''' </summary>
Partial Public Class DiveLog_Template2

    Private dive As AxDive

    Friend Sub Draw(ByVal d As AxDive, ByVal doc As PdfFileWriter.PdfDocument, ByVal revisioncount As Integer)
        Define_Document(d, doc, revisioncount)
    End Sub

    Friend Sub Dispose()
        Define_Document_Dispose()
    End Sub

End Class
