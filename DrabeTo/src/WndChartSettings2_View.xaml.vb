' Popup centered on the main window that shows a plot view model's chart and closes that view
' model when the window closes.
Imports System.Windows

Public Class WndChartSettings2_View
    Inherits AxPopupWindow
    Public Sub New(ByRef datacontext As DataPlot_ViewModel)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.Owner = AppGlobals.MainWindow
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner
        ' With no view model, the window binds to itself and hosts no chart.
        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            Me.DataContext = datacontext
            ChartHost.Child = datacontext.Chart.Chart
        End If
    End Sub


    Public Sub AxPopupWindow_Closed(sender As Object, e As EventArgs)
        TryCast(Me.DataContext, DataPlot_ViewModel)?.Close()
        Me.DataContext = Nothing
    End Sub

End Class
