''' <summary>
''' Code-behind for a dialog that is owned by and centred on the main menu and cannot be minimized;
''' it binds to the given view model, or to itself when none is passed. Closing clears the binding,
''' and the chest-distance value decides which of the above/under labels is shown.
''' </summary>
Public Class WndDiveNew_View

    Public Sub New(ByRef datacontext As WndDiveNew_ViewModel)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Owner = App.MainMenu
        CanMinimize = False
        WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            Me.DataContext = datacontext
        End If

    End Sub

    Public Sub AxWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        DataContext = Nothing
    End Sub
    Public Sub NUD_ChestDistance_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Values within 0.05 of zero show neither label, e.g. 0.03 hides both, 0.05 shows
        ' Lb_Above, and -0.2 shows Lb_Under.
        If NUD_ChestDistance.Value >= 0.05 Then 'Up
            Lb_Under.Visibility = System.Windows.Visibility.Hidden
            Lb_Above.Visibility = System.Windows.Visibility.Visible
        ElseIf NUD_ChestDistance.Value <= -0.05 Then 'Down
            Lb_Under.Visibility = System.Windows.Visibility.Visible
            Lb_Above.Visibility = System.Windows.Visibility.Hidden
        Else 'Center
            Lb_Under.Visibility = System.Windows.Visibility.Hidden
            Lb_Above.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub
End Class
