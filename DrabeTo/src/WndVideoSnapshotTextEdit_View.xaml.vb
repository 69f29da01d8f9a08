' Popup window centred on its owner, with the given WndVideoSnapshotTextEdit_ViewModel as
' DataContext, or the window itself when Nothing.
Imports System.Windows.Controls

Public Class WndVideoSnapshotTextEdit_View
  Inherits AxPopupWindow

  Public Sub New(ByRef datacontext As WndVideoSnapshotTextEdit_ViewModel)

    ' This call is required by the designer.
    InitializeComponent()

    ' When the external video menu setting is on, the separate video window owns the popup instead
    ' of MainWindow.
    If GV.Settings.ExternalVideoMenu Then
      Owner = GV.Settings.DisplayVidWin
    Else
      Owner = MainWindow
    End If

    WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

    If datacontext Is Nothing Then
      Me.DataContext = Me
    Else
      Me.DataContext = datacontext
    End If
  End Sub


  Public Sub AxPopupWindow_Closed(sender As Object, e As EventArgs)
  End Sub

End Class
