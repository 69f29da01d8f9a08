''' <summary>
''' Editor of one contact; its data context is the editor's view model.
''' </summary>
Public Class BusinessUC_Contact_View

End Class
