''' <summary>
''' What WndDataRecovery shows after the database model was updated: the employees currently
''' stored (the contacts and locations have only their headers in the window).
''' </summary>
Public Class WndDataRecovery_ViewModel
    Inherits ObservableObject

    Public ReadOnly Property CurrentEmployees As IEnumerable

    Public Sub New(currentemployees As IEnumerable)
        Me.CurrentEmployees = currentemployees
    End Sub

End Class
