' Page code-behind with two toggles that each show their own menu; checking one unchecks the
' other, so at most one menu is visible at a time.
Imports System.Windows

Public Class VidPage_MultiDisplay_View
    Inherits AxPage

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub CbLayoutMenu_Checked(sender As Object, e As RoutedEventArgs)
        LayoutMenu.Visibility = Visibility.Visible
        ' Raises the other toggle's Unchecked handler, which collapses its menu without touching
        ' this toggle, so the calls do not loop.
        CbRecMenu.IsChecked = False
    End Sub
    Public Sub CbLayoutMenu_Unchecked(sender As Object, e As RoutedEventArgs)
        LayoutMenu.Visibility = Visibility.Collapsed
    End Sub
    Public Sub CbRecMenu_Checked(sender As Object, e As RoutedEventArgs)
        RecMenu.Visibility = Visibility.Visible
        CbLayoutMenu.IsChecked = False
    End Sub
    Public Sub CbRecMenu_Unchecked(sender As Object, e As RoutedEventArgs)
        RecMenu.Visibility = Visibility.Collapsed
    End Sub
    Private Sub HandleWindowClick(sender As Object, e As RoutedEventArgs)
        CbRecMenu.IsChecked = False
        CbLayoutMenu.IsChecked = False
    End Sub
End Class
