Imports DrabeTo

Namespace Global.A

    ''' <summary>
    ''' The program's state as the start sequence builds it: the settings, the projects, the active
    ''' dives and (AppState.Navigation.vb) the navigator with the main window. Older names of the same
    ''' objects (Globals, AppGlobals, DDMSystem, gAx*, My.DaltanorBase) forward here.
    ''' </summary>
    Partial Public NotInheritable Class AppState

        Friend Shared Settings As Config
        Friend Shared Projects As ProjectManager
        ''' <summary>The dives running on this system.</summary>
        Friend Shared AtvDives As ActiveDivesManager

        Public Shared Function GetAPP_Settings() As Config
            Return Settings
        End Function

        Public Shared Function GetProject() As ProjectManager
            Return Projects
        End Function

        Public Shared Function GetAtvDives() As ActiveDivesManager
            Return AtvDives
        End Function

    End Class

End Namespace
