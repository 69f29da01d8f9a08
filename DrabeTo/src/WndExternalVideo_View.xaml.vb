''' <summary>
''' Window bound to the given video view model; closing it unloads the external video option.
''' </summary>
Public Class WndExternalVideo_View
    Inherits AxWindow

    Public Sub New(ByVal vm As WndVideo_ViewModel)
        Me.InitializeComponent()
        Me.DataContext = vm
    End Sub

    Public Sub AxWindow_Closed(sender As Object, e As EventArgs)
        VideoControlerSingleton.GetInstance.UnloadExternalVideoOpt()
    End Sub
End Class
