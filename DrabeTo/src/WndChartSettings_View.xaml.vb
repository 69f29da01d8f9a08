''' <summary>
''' Popup window owned by and centred on MainWindow, with the given Dive_ViewModel as DataContext,
''' or the window itself when Nothing; AxPopupWindow_Closed drops that binding.
''' </summary>
Public Class WndChartSettings_View
  Inherits AxPopupWindow

  Public Sub New(ByRef datacontext As Dive_ViewModel)

    ' This call is required by the designer.
    InitializeComponent()

    Owner = MainWindow
    WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

    If datacontext Is Nothing Then
      Me.DataContext = Me
    Else
      Me.DataContext = datacontext
    End If
  End Sub

  Public Sub AxPopupWindow_Closed(sender As Object, e As EventArgs)
    DataContext = Nothing
  End Sub
End Class
