Imports System.Collections.ObjectModel

''' <summary>
''' A page that holds other pages (its tabs). One of them is the current page; update and close
''' are forwarded to it.
''' </summary>
Public MustInherit Class AxMenuVM
    Inherits AxPageVM

    Public ReadOnly Property Pages As New ObservableCollection(Of AxPageVM)

    Protected _currentpage As AxPageVM

    ''' <summary>
    ''' Changing the page closes the old one (kept alive, it stays in the menu) and updates the new one.
    ''' </summary>
    Public Property CurrentPage As AxPageVM
        Get
            Return _currentpage
        End Get
        Set(value As AxPageVM)
            If _currentpage Is value Then Exit Property
            Dim old = _currentpage
            If old IsNot Nothing Then old.ClosePage(True)
            _currentpage = value
            If value IsNot Nothing Then value.UpdatePage()
            NotifyPropertyChanged(NameOf(CurrentPage))
            For Each p In Pages
                p.NotifyPropertyChanged(NameOf(PageIsSelected))
            Next
        End Set
    End Property

    ''' <summary>
    ''' Shows the pages as tabs when the settings ask for it.
    ''' </summary>
    Public Overridable ReadOnly Property IsMenuTabs As Boolean
        Get
            Return A.AppState.GetAPP_Settings.IsMenuTabs
        End Get
    End Property

    ''' <summary>
    ''' The tab strip is hidden when it would show a single tab.
    ''' </summary>
    Public Overridable ReadOnly Property HideTabs As Boolean
        Get
            Return Pages.Count <= 1
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Friend Overrides Sub UpdatePage()
        If CurrentPage IsNot Nothing Then CurrentPage.UpdatePage()
    End Sub

    Friend Overrides Sub ClosePage(Optional keepalive As Boolean = False)
        If CurrentPage IsNot Nothing Then CurrentPage.ClosePage(keepalive)
    End Sub

End Class
