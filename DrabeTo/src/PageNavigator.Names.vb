''' <summary>
''' The navigator under the names of older files: App.DBG.VideoMenuWindow and
''' VideoControlerSingleton.GetInstance (CurrentVideoPage, UnloadExternalVideoOpt).
''' </summary>
Partial Public Class PageNavigator

    Public ReadOnly Property VideoMenuWindow As WndExternalVideo_View
        Get
            Return WndVideo
        End Get
    End Property

    Friend Sub UnloadExternalVideoOpt()
        CloseVideoWindow()
    End Sub

End Class

Public NotInheritable Class VideoControlerSingleton

    Public Shared Function GetInstance() As PageNavigator
        Return A.AppState.Navigator
    End Function

End Class
