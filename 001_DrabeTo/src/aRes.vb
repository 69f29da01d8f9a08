' Names and texts of the main menu page and the generic menu, read by short accessors.

Public Module aRes
    Public ReadOnly Property Word_Reports As String
        Get
            Return My.Resources.Word_Reports
        End Get
    End Property
    ''' <summary>Property of the main menu page that tells whether the video menu is external.</summary>
    Public ReadOnly Property Word_ExternalVideoPlayerApp As String
        Get
            Return NameOf(MainPage_ViewModel.ExternalVideoMenu)
        End Get
    End Property
    ''' <summary>Property of the main menu page that tells whether the program runs full screen.</summary>
    Public ReadOnly Property Word_FullScreen As String
        Get
            Return NameOf(MainPage_ViewModel.IsFullScreen)
        End Get
    End Property
End Module
