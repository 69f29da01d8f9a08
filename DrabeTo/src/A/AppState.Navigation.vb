Imports DrabeTo
Imports System.Windows

Namespace Global.A

    Partial Public NotInheritable Class AppState

        ''' <summary>The navigator that owns the main window and the video window.</summary>
        Friend Shared Navigator As PageNavigator

        Public Shared Function GetMainWindowVM() As WndMain_ViewModel
            Return Navigator.WndMainVM
        End Function

        ''' <summary>
        ''' After the user confirms: closes the video window and the pages, closes the cameras and ends
        ''' the program; App's Exit handler then saves the settings and stops the other modules.
        ''' </summary>
        Public Shared Async Sub CloseApp()
            Dim msg As New Wnd_MsgBox(Settings.Strings.Dialog_CloseApplication, MbButtons.YesNo, App.MainMenu)
            msg.ShowDialog()
            If msg.Result <> MbResult.Yes Then Exit Sub

            If Navigator.ExternalVideoMenu Then Navigator.WndVideo.Close()
            Navigator.ClearMain()
            If Navigator.CurrentPage IsNot Nothing Then Navigator.CurrentPage.ClosePage()
            Await VideoLibrary.VideoModule.VM_Close_Async()
            Application.Current.Shutdown()
        End Sub

    End Class

End Namespace
