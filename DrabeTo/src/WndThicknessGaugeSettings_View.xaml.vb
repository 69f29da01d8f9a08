' Settings popup for a thickness gauge view model, centered on the main window. The close button
' only closes the window, and the Closed handler then clears the DataContext.
Imports System.Windows

Public Class WndThicknessGaugeSettings_View
    Inherits AxPopupWindow
    Public Sub New(ByRef datacontext As WndThicknessGaugeSettings_ViewModel)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.Owner = AppGlobals.MainWindow
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner

        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            Me.DataContext = datacontext
        End If

    End Sub

    Public Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub


    Public Sub AxPopupWindow_Closed(sender As Object, e As EventArgs)
        Me.DataContext = Nothing
    End Sub

End Class
