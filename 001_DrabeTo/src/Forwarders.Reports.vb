' The program's stores and folders under the names the dive log uses.

Partial Public NotInheritable Class AppGlobals

    ''' <summary>
    ''' The program's stores (employees, contacts, locations, projects).
    ''' </summary>
    Public Shared ReadOnly Property Database As DataInterface
        Get
            Return DataInterface.Data
        End Get
    End Property

End Class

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
