''' <summary>
''' One employee of the employees store, as the lists and the export show it.
''' </summary>
Public Class AxEmployee_ViewModel
    Inherits SelectableObject_ViewModel

    Private ReadOnly _DBemployees As IData_AxEmployees
    Private _AxEmployee As AxEmployee

    Public ReadOnly Property AxEmployee As AxEmployee
        Get
            Return _AxEmployee
        End Get
    End Property
    Public ReadOnly Property ID As String
        Get
            Return _AxEmployee.ID
        End Get
    End Property
    Public ReadOnly Property RefName As String
        Get
            Return _AxEmployee.RefName
        End Get
    End Property

    Public Sub New(emp As AxEmployee, db As IData_AxEmployees)
        _AxEmployee = emp
        _DBemployees = db
    End Sub

    ''' <summary>
    ''' Reads the employee again from the store; an employee the store no longer has stays as it was.
    ''' </summary>
    Friend Sub GetEmployeeData()
        Dim emp As AxEmployee = _DBemployees.GetSingle(ID)
        If emp IsNot Nothing Then
            _AxEmployee = emp
            NotifyPropertyChanged(String.Empty)
        End If
    End Sub
End Class
