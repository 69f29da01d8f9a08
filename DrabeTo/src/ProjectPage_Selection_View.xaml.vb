''' <summary>
''' The project selection page: the registered projects on the left, the selected project's files
''' on the right. All logic lives in ProjectPage_Selection_ViewModel.
''' </summary>
Public Class ProjectPage_Selection_View

End Class
