' The program's folders under the names the dive log uses.

Partial Public NotInheritable Class AppData

    ''' <summary>
    ''' The folder the dive log PDFs are written to, in the data folder, ending with a separator.
    ''' </summary>
    Public Shared Function Path_Program_Subfolder_LogDiveLogPDF() As String
        Dim folder As String = DataInterface.DataRootPath & "DiveLogs" & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

End Class
