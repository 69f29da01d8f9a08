Imports DrabeTo
Imports System.Windows

Namespace Global.A

    Partial Public NotInheritable Class D

        ''' <summary>The navigator that owns the main window and the video window.</summary>
        Friend Shared Navigator As PageNavigator

        Public Shared Function GetMainWindowVM() As WndMain_ViewModel
            Return Navigator.WndMainVM
        End Function

        ''' <summary>
        ''' After the user confirms: closes the pages and the video window, saves the settings, stops the
        ''' stream server, the sensors and the video, and ends the program (Janitor's processes end with it).
        ''' </summary>
        Public Shared Async Sub CloseApp()
            Dim msg As New Wnd_MsgBox(Settings.Strings.Dialog_CloseApplication, MbButtons.YesNo, App.MainMenu)
            msg.ShowDialog()
            If msg.Result <> MbResult.Yes Then Exit Sub

            If Navigator.ExternalVideoMenu Then Navigator.WndVideo.Close()
            Navigator.ClearMain()
            If Navigator.CurrentPage IsNot Nothing Then Navigator.CurrentPage.ClosePage()
            Settings.SaveConfiguration()
            LocalStreamServer.StopServer()
            SensorsLibrary.SensorModule.SM_Close()
            Await VideoLibrary.VideoModule.VM_Close_Async()
            Application.Current.Shutdown()
        End Sub

    End Class

End Namespace
