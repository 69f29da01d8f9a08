' Popup centered on the main window for a recovery view model. Its code-behind only switches panel
' visibility. Each Show/Hide button flips its own caption and swaps between a panel of new items
' and a panel of all items, except the employees button, which shows or hides a single list.
Imports System.Windows

''' <summary>
''' Interaktionslogik für WndDataRecovery.xaml
''' </summary>
Public Class WndDataRecovery
    Inherits AxPopupWindow
    Public Sub New(ByRef datacontext As WndDataRecovery_ViewModel)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me.Owner = AppGlobals.MainWindow
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.DataContext = datacontext
    End Sub


    Public Sub BtnShowAllContacts_Click(sender As Object, e As RoutedEventArgs)
        ' The caption holds the toggle state: "Show" means the all-contacts panel is hidden, so a
        ' click reveals it and collapses the new-contacts panel. Any other caption takes the
        ' reverse branch.
        If BtnShowAllContacts.Content = "Show" Then
            BtnShowAllContacts.Content = "Hide"
            BrdNewContacts.Visibility = Visibility.Collapsed
            BrdAllContacts.Visibility = Visibility.Visible
        Else
            BtnShowAllContacts.Content = "Show"
            BrdNewContacts.Visibility = Visibility.Visible
            BrdAllContacts.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Sub BtnShowAllLocations_Click(sender As Object, e As RoutedEventArgs)
        If BtnShowAllLocations.Content = "Show" Then
            BtnShowAllLocations.Content = "Hide"
            BrdNewLocations.Visibility = Visibility.Collapsed
            BrdAllLocations.Visibility = Visibility.Visible
        Else
            BtnShowAllLocations.Content = "Show"
            BrdNewLocations.Visibility = Visibility.Visible
            BrdAllLocations.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Sub BtnShowAllEmployees_Click(sender As Object, e As RoutedEventArgs)
        ' Unlike the other toggles, nothing is hidden in exchange; only the current-employees list
        ' is shown or collapsed.
        If BtnShowAllEmployees.Content = "Show" Then
            BtnShowAllEmployees.Content = "Hide"
            IC_CurrentEmps.Visibility = Visibility.Visible
        Else
            BtnShowAllEmployees.Content = "Show"
            IC_CurrentEmps.Visibility = Visibility.Collapsed

        End If
    End Sub
End Class
