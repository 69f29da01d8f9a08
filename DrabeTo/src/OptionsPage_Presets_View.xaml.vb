' Code-behind for a presets page that switches among three sub-pages with tab-like buttons. Each
' click handler disables its own button, enables the other two, shows its own page and collapses
' the other two. After any click exactly one page is visible, and the button for that page cannot
' be pressed again.
Partial Public Class OptionsPage_Presets_View
    Inherits AxPage

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub BtnProject_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs)
        Me.BtnProject.IsEnabled = False
        Me.BtnPlanning.IsEnabled = True
        Me.BtnAlarms.IsEnabled = True

        Me.PageProject.Visibility = Windows.Visibility.Visible
        Me.PagePlanning.Visibility = Windows.Visibility.Collapsed
        Me.PageAlarms.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public Sub BtnPlanning_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs)
        Me.BtnProject.IsEnabled = True
        Me.BtnPlanning.IsEnabled = False
        Me.BtnAlarms.IsEnabled = True

        Me.PageProject.Visibility = Windows.Visibility.Collapsed
        Me.PagePlanning.Visibility = Windows.Visibility.Visible
        Me.PageAlarms.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public Sub BtnAlarms_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs)
        Me.BtnProject.IsEnabled = True
        Me.BtnPlanning.IsEnabled = True
        Me.BtnAlarms.IsEnabled = False

        Me.PageProject.Visibility = Windows.Visibility.Collapsed
        Me.PagePlanning.Visibility = Windows.Visibility.Collapsed
        Me.PageAlarms.Visibility = Windows.Visibility.Visible
    End Sub
End Class
