''' <summary>
''' View model for a video window. The constructor creates the top-menu view model it exposes.
''' CurrentPage is read live from the video controller singleton on every access, and Page holds
''' that property's name. The two titles come from the system's localized strings and from a
''' resource prefix joined with the application version. FreezeApp is a flag that raises change
''' notification whenever it is set.
''' </summary>
Public Class WndVideo_ViewModel
    Inherits ObservableObject

    Private _freezeApp As Boolean

    Private mTopMenuVM As TopMenu_ViewModel

    Public Sub New()
        Me.mTopMenuVM = New TopMenu_ViewModel
    End Sub

    Public ReadOnly Property TopMenuVM As TopMenu_ViewModel
        Get
            Return Me.mTopMenuVM
        End Get
    End Property
    Public ReadOnly Property CurrentPage As IPage
        Get
            Return VideoControlerSingleton.GetInstance.CurrentVideoPage
        End Get
    End Property
    ''' <summary>
    ''' The name of CurrentPage, which the navigator notifies when the video page changes.
    ''' </summary>
    Public ReadOnly Property Page As String = NameOf(CurrentPage)

    Public ReadOnly Property Title As String
        Get
            Return DDMSystem.GetInstance.Strings.Video_Menu_Window
        End Get

    End Property
    Public ReadOnly Property Title2 As String
        Get
            Return My.Resources.DDM_Taltavio_String_Version & ApplicationVersion
        End Get
    End Property
    ''' <summary>
    ''' Backed by the private _freezeApp field.
    ''' </summary>
    Public Property FreezeApp As Boolean
        Get
            Return _freezeApp
        End Get
        Set(value As Boolean)
            _freezeApp = value
            NotifyPropertyChanged(NameOf(FreezeApp))
        End Set
    End Property

End Class
