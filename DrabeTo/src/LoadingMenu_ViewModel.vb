''' <summary>
''' The page the main window shows while the program starts: what is being loaded.
''' </summary>
Public Class LoadingMenu_ViewModel
    Inherits ObservableObject
    Implements IPage

    Private _progressText As String

    Public Property ProgressText As String
        Get
            Return _progressText
        End Get
        Set(value As String)
            _progressText = value
            NotifyPropertyChanged(NameOf(ProgressText))
        End Set
    End Property

    Public ReadOnly Property PageInfo As String Implements IPage.PageInfo
        Get
            Return _progressText
        End Get
    End Property

    Public Sub UpdatePage() Implements IPage.UpdatePage
    End Sub

    Public Sub ClosePage(Optional keepalive As Boolean = False) Implements IPage.ClosePage
    End Sub

End Class
