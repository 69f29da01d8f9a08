' Ties a popup window to an external process. Closing the window kills the process if it is still
' running, and the process exiting closes the window and reactivates its owner. The owner is
' App.DBG.VideoMenuWindow when App.DBG.ExternalVideoMenu is set, otherwise the main menu.
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration

Public Class WndVideoSnapshotPaint_View
    Friend WithEvents PaintProc As New Process

    Public Sub AxPopupWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' When ProcExited caused the close, HasExited is already true, so Kill is not attempted.
        If Not PaintProc.HasExited Then PaintProc.Kill()
    End Sub

    Public Sub ProcExited(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaintProc.Exited
        ' Exited may be raised off the UI thread, so the close and the owner activation are run
        ' through PaintPanel's Invoke.
        PaintPanel.Invoke(New Action(Sub()
                                         Close()
                                         Owner.Activate()
                                     End Sub))

    End Sub

    Public Sub New(ByRef datacontext As WndVideoSnapshotPaint_ViewModel)

        InitializeComponent()
        If App.DBG.ExternalVideoMenu Then
            Owner = App.DBG.VideoMenuWindow
        Else
            Owner = App.MainMenu
        End If
        WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            Me.DataContext = datacontext
        End If

    End Sub


End Class
