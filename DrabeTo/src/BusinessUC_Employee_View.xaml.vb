''' <summary>
''' Editor of one employee; its data context is the editor's view model.
''' </summary>
Public Class BusinessUC_Employee_View

End Class
