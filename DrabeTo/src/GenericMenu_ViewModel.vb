''' <summary>
''' A menu with no parent menu whose settable caption doubles as its page name; pages are appended
''' through AddContent, and the first page added becomes the current one.
''' </summary>
Public Class GenericMenu_ViewModel
    Inherits AxMenuVM

#Region " VIEWMODEL PROPERTIES "

    Private _menuname As String = $"{aRes.Word_Reports}"
    Public Property MenuName As String
        Get
            Return _menuname
        End Get
        Set(value As String)
            _menuname = value
            NotifyPropertyChanged(NameOf(Me.MenuName))
        End Set
    End Property

    Public Overrides ReadOnly Property PageName As String
        Get
            Return _menuname
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New(Nothing)
        'base = Nothing parent menu
    End Sub

    Friend Sub AddContent(page As AxPageVM)
        Pages.Add(page)
        ' Later pages are only appended, so CurrentPage stays on the first page added until
        ' something else changes it.
        If CurrentPage Is Nothing Then
            _currentpage = page 'First Page to be shown when the GenericMenu is opened
        End If
    End Sub

End Class
