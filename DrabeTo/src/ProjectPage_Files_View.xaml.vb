''' <summary>
''' Code-behind class for the project files view, with no logic of its own.
''' </summary>
Public Class ProjectPage_Files_View

End Class
