' Code-behind for a view where one button toggles a level-info border. The button's own caption
' records which state is currently shown.
Imports System.Windows

Public Class DiveUC_ModMultiLevel_View

    ''' <summary>
    ''' Shows or hides the level info
    ''' </summary>
    Public Sub BtnInfo_Click(sender As Object, e As RoutedEventArgs)
        If Me.BtnInfo.Content = EchoMessages.INFO Then
            Me.BtnInfo.Content = EchoMessages.CLOSE
            Me.BrdrLevelInfo.Visibility = Windows.Visibility.Visible
        Else
            Me.BtnInfo.Content = EchoMessages.INFO
            Me.BrdrLevelInfo.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub


End Class
