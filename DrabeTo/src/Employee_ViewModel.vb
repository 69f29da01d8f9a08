Imports System.ComponentModel

''' <summary>
''' Pairs an Employee with an IsMain flag that is kept on this view model, not on the Employee.
''' </summary>
Public Class Employee_ViewModel
    Inherits SelectableObject_ViewModel

    Private _Employee As Employee

    ''' <summary>
    ''' Returns the employee associated to this viemodel
    ''' </summary>
    Public ReadOnly Property Employee As Employee
        Get
            Return _Employee
        End Get
    End Property

    Private _blnIsMain As Boolean

    ''' <summary>
    ''' Returns or sets whether the employee associated to this viewmodel is the main diver or not
    ''' </summary>
    Public Property IsMain As Boolean
        Get
            Return _blnIsMain
        End Get

        Set(value As Boolean)
            _blnIsMain = value
            NotifyPropertyChanged(NameOf(Me.IsMain))
        End Set
    End Property

    ''' <summary>
    ''' There is no null check here, so Employee can be Nothing.
    ''' </summary>
    Public Sub New(ByRef emp As Employee)
        _Employee = emp
    End Sub
End Class
