Imports System.Collections.ObjectModel
Imports System.Windows

''' <summary>
''' Lets the user pick one entry of a list in a dialog over owner. The dialog is shown by the
''' constructor; Cancelled and SelectedObject hold the answer when it returns.
''' </summary>
Public Class WndListSelection_ViewModel
    Inherits ObservableObject

    Private _selectedObject As SelectableObject_ViewModel

    Public Sub New(items As ObservableCollection(Of SelectableObject_ViewModel), current As SelectableObject_ViewModel, owner As Window)
        _Items = items
        SelectedObject = current
        Dim wnd As New WndListSelection_View(Me) With {.Owner = owner}
        _Cancelled = wnd.ShowDialog() <> True
    End Sub

    Public ReadOnly Property Items As ObservableCollection(Of SelectableObject_ViewModel)

    Public ReadOnly Property Cancelled As Boolean

    Public Property SelectedObject As SelectableObject_ViewModel
        Get
            Return _selectedObject
        End Get
        Set(value As SelectableObject_ViewModel)
            If _selectedObject IsNot Nothing Then _selectedObject.IsSelected = False
            _selectedObject = value
            If _selectedObject IsNot Nothing Then _selectedObject.IsSelected = True
            NotifyPropertyChanged(NameOf(SelectedObject))
        End Set
    End Property

End Class
