Imports DataStorageLibrary

''' <summary>
''' Edits a copy of a contact (the company or a client); Nothing starts a new one.
''' </summary>
Public Class BusinessUC_ContactEdit_ViewModel
    Inherits ObservableObject
    Implements IBusinessObjectUC

    Private _ctedit As AxContact
    Public ReadOnly Property CtEdit As AxContact
        Get
            Return _ctedit
        End Get
    End Property

    Private Sub SetDataObject(Input As ISavable) Implements IBusinessObjectUC.SetDataObject
        _ctedit = New AxContact
        If Input IsNot Nothing Then _ctedit.Copy(DirectCast(Input, AxContact))
        NotifyPropertyChanged(NameOf(CtEdit))
    End Sub
End Class

''' <summary>
''' Edits a copy of an employee (a diver of the staff); Nothing starts a new one.
''' </summary>
Public Class BusinessUC_EmployeeEdit_ViewModel
    Inherits ObservableObject
    Implements IBusinessObjectUC

    Private _empedit As AxEmployee
    Public ReadOnly Property EmpEdit As AxEmployee
        Get
            Return _empedit
        End Get
    End Property

    Private Sub SetDataObject(Input As ISavable) Implements IBusinessObjectUC.SetDataObject
        If Input Is Nothing Then
            _empedit = New AxEmployee
        Else
            _empedit = New AxEmployee(DirectCast(Input, Diver))
        End If
        NotifyPropertyChanged(NameOf(EmpEdit))
    End Sub
End Class
