Imports System.Windows

Public Class WndListSelection_View

    Public Sub New(vm As WndListSelection_ViewModel)
        InitializeComponent()
        DataContext = vm
    End Sub

    Private Sub Apply_Click(sender As Object, e As RoutedEventArgs)
        ' Setting DialogResult closes the dialog, and ShowDialog then returns True.
        DialogResult = True
    End Sub

End Class
