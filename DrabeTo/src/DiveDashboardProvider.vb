''' <summary>
''' Builds the dashboard shown in the main window: it shows the first of the active dives and
''' follows the list as dives start and finish.
''' </summary>
Public Class DiveDashboardProvider
    Friend Shared Function GetDiveDashboard() As DashBoardUC3_View
        Dim db As New DashBoardUC3_View
        Dim atv = A.AppState.GetAtvDives
        If atv IsNot Nothing Then
            Dim show = Sub()
                           db.Dive = atv.ActiveDives.FirstOrDefault
                           db.Diver = db.Dive?.Dive.Diver
                       End Sub
            show()
            AddHandler atv.ActiveDives.CollectionChanged, Sub(s, e) show()
        End If
        Return db
    End Function
End Class
