Imports System.Windows

''' <summary>
''' The window of WndSetDmReference_ViewModel, over the main window.
''' </summary>
Public Class WndSetDmReference_View
    Inherits AxPopupWindow

    Public Sub New(datacontext As WndSetDmReference_ViewModel)
        InitializeComponent()
        Me.Owner = AppGlobals.MainWindow
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner
        Me.DataContext = datacontext
    End Sub

    Public Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub
End Class
