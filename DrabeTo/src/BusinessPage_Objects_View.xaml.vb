''' <summary>
''' A business page (employees, contacts or locations); all logic lives in its view model.
''' </summary>
Public Class BusinessPage_Objects_View

End Class
