''' <summary>
''' A menu view model whose constructor creates a single selection page, registers it and makes it
''' current, passing itself as that page's owner. It forwards update and close requests to the
''' current page, and does nothing when no page is current.
''' </summary>
Public Class FoldersMenu_ViewModel
  Inherits AxMenuVM


  Public Overrides ReadOnly Property PageName As String
    Get
      Return My.Application.Strings.Folders_Menu_Title
    End Get
  End Property

  'Pages

  Private Pg_Selection As ProjectPage_Selection_ViewModel


  Public Sub New()
    MyBase.New(Nothing)
    Pg_Selection = New ProjectPage_Selection_ViewModel(Me)
    Pages.Add(Pg_Selection)
    _CurrentPage = Pg_Selection
  End Sub


  Friend Overrides Sub UpdatePage()
    If CurrentPage IsNot Nothing Then CurrentPage.UpdatePage()
  End Sub

  Friend Overrides Sub ClosePage(Optional force As Boolean = False)
    If CurrentPage IsNot Nothing Then CurrentPage.ClosePage(force)
  End Sub

End Class
