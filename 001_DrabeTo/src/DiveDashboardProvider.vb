''' <summary>
''' Builds the dashboard shown in the main window for the active dives.
''' </summary>
Public Class DiveDashboardProvider
    Friend Shared Function GetDiveDashboard() As DashBoardUC3_View
        Dim db As New DashBoardUC3_View
        Dim atv = A.D.GetAtvDives
        If atv IsNot Nothing AndAlso atv.ActiveDives.Count > 0 Then
            db.Dive = atv.ActiveDives(0)
            db.Diver = atv.ActiveDives(0).Dive.Diver
        End If
        Return db
    End Function
End Class
