' Builds a PDF dive log for one dive, saves it under a log subfolder, copies it to the export path
' and then opens it. The file name is a timestamp from StringUtilities.FileNameDateTime joined to
' the diver's name, the dive number prefix and the dive number rounded to a whole number.
' PdfFileWriter creates a letter-size document measured in inches, and a DiveLog_Template2 draws
' the dive onto it. The create, copy and open stages each swallow their own exceptions, so the
' later stages still run when an earlier one fails.
Imports System.Diagnostics

Public Class AxDiveLog

    ''' <remarks>
    ''' Version 2.21.2
    ''' Version 2.36.2
    ''' </remarks>
    Public Shared Sub CreatePDF(ByVal d As AxDive, ByVal revisioncount As Integer, ByVal showbaseplanning As Boolean, ByVal showmaxplanning As Boolean, ByVal showselectedplanning As Boolean)
        Dim s As String

        s = String.Empty
        s &= ""
        s &= d.Diver.Name()
        s &= ""
        s &= d.DiveNumberPrefix()
        s &= ""
        ' DoubleTS with 0 decimals rounds half away from zero, so a dive number of 12.5
        ' contributes 13 and 12.4 contributes 12.
        s &= StringUtilities.DoubleTS(d.DiveNumber, 0)

        s &= ""

        ' Now is never Date.MinValue, so FileNameDateTime formats the current moment as given and
        ' does not use its own fallback.
        Dim Filename As String = StringUtilities.FileNameDateTime(Now()) & "" & s

        Dim FilenameExtension As String = ""

        Dim FullFilePathName As String = AppData.Path_Program_Subfolder_LogDiveLogPDF() & "" & Filename & FilenameExtension

        ' Both are declared outside the Try so that the Catch can dispose whichever one was
        ' already created when the failure happened.
        Dim doc As PdfFileWriter.PdfDocument = Nothing
        Dim dlt As DiveLog_Template2 = Nothing

        Try
            '---------------------------------------------
            'To Create the document object
            '---------------------------------------------
            doc = New PdfFileWriter.PdfDocument(PdfFileWriter.PaperType.Letter, False, PdfFileWriter.UnitOfMeasure.Inch, FullFilePathName)
            doc.Debug = False
            '---------------------------------------------
            'to create an info object 
            '---------------------------------------------

            Dim myCompany As AxContact
            ' Project or its MyCompany may be Nothing; an empty AxContact in their place keeps the
            ' info calls below from dereferencing Nothing.
            If d.Project IsNot Nothing AndAlso d.Project.MyCompany IsNot Nothing Then
                myCompany = d.Project.MyCompany()
            Else
                myCompany = New AxContact()
            End If

            Dim info As PdfFileWriter.PdfInfo = PdfFileWriter.PdfInfo.CreatePdfInfo(doc)
            info.Title(myCompany.CompanyName & "")
            info.Author(myCompany.Name() & "")
            info.Keywords("")
            info.Subject("")
            info.CreationDate(Now())

            '---------------------------------------------
            'to draw some text 
            '---------------------------------------------
            dlt = New DiveLog_Template2(showbaseplanning, showmaxplanning, showselectedplanning)
            ' The template writes onto doc, so the document must exist before this call; the three
            ' flags go to the template's constructor and revisioncount goes to Draw.
            dlt.Draw(d, doc, revisioncount)
            '---------------------------------------------
            'To save the document to disk
            '---------------------------------------------
            doc.CreateFile()
            '---------------------------------------------

            ''' CreatePDF: Put at the end a dispose.
            dlt.Dispose()
            dlt = Nothing
            ''' CreatePDF: Put at the end a dispose
            doc.Dispose()
            doc = Nothing

        Catch ex As System.Exception
            ' The exception is discarded here, and the copy and open steps below still run; if no
            ' file was written, they fail silently as well.
            If doc IsNot Nothing Then
                doc.Dispose()
                doc = Nothing
            End If

            If dlt IsNot Nothing Then
                dlt.Dispose()
                dlt = Nothing
            End If
        End Try

        Try
            Dim fileToCopy As New IO.FileInfo(FullFilePathName)
            ' CopyTo without the overwrite flag throws when the target file already exists, and
            ' the empty Catch swallows that case too.
            fileToCopy.CopyTo(AppData.Settings().LogExportPath & "" & Filename & FilenameExtension)
        Catch ex As Exception
        End Try

        '--------------------------------------------
        'To try to open the generated file
        '--------------------------------------------
        Try
            Using pp As New System.Diagnostics.Process()
                pp.StartInfo.FileName = FullFilePathName
                ' With shell execution the operating system opens the PDF in its associated
                ' viewer; the Using block disposes only this Process object, not the viewer.
                pp.StartInfo.UseShellExecute = True
                pp.StartInfo.RedirectStandardOutput = False
                pp.Start()
            End Using
        Catch ex As System.Exception
        End Try

    End Sub

End Class
