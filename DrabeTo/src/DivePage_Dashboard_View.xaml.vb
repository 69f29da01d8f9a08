' Page code-behind that shows the layout menu while its toggle is checked and collapses it when
' the toggle is unchecked.
Imports System.Windows

Partial Public Class DivePage_Dashboard_View
    Inherits AxPage

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub CbLayoutMenu_Checked(sender As Object, e As RoutedEventArgs)
        LayoutMenu.Visibility = Visibility.Visible
    End Sub
    Public Sub CbLayoutMenu_Unchecked(sender As Object, e As RoutedEventArgs)
        LayoutMenu.Visibility = Visibility.Collapsed
    End Sub

    Private Sub HandleWindowClick(sender As Object, e As RoutedEventArgs)
        ' Unchecking raises the Unchecked handler, which collapses the menu.
        CbLayoutMenu.IsChecked = False
    End Sub

End Class
