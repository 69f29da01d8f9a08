' Windows Forms window that, once shown, sizes its video panel to the largest 16:9 or 4:3 area
' that fits the window.
Imports System.Windows.Forms

Public Class WndVideoFullScreen
    Private SelectedRatio As VideoRatio
    Public Sub New(ratio As VideoRatio)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        SelectedRatio = ratio


    End Sub

    Public Sub FullScreenWindow_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Dim ratio As Double
        If SelectedRatio = VideoRatio.R16_9
            ratio = 16/9
        else
            ratio = 4/3
        End If


        ' For example, a 1920x1200 window at 16:9 gives 1920/(16/9) = 1080, which is not above
        ' 1200, so the panel becomes 1920 wide and 1080 high.
        If (Me.Width / ratio > Me.Height) Then
            VideoPanel1.Height = Me.Height
            VideoPanel1.Width = CInt(Me.Height * ratio)


        Else
            VideoPanel1.Width = Me.Width
            VideoPanel1.Height = CInt(Me.Width / ratio)

        End If
    End Sub
End Class
