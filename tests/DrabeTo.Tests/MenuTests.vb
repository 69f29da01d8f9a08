Imports DrabeTo

''' <summary>
''' A menu's tabs (AxPageVM.OpenPageCommand, AxMenuVM.CurrentPage): opening a page closes the one
''' shown (kept alive), updates the new one and moves the selection.
''' </summary>
Public Class MenuTests

    Private Class Page
        Inherits AxPageVM
        Public Updates As Integer
        Public Closes As New List(Of Boolean)
        Public Sub New(menu As AxMenuVM)
            MyBase.New(menu)
        End Sub
        Public Overrides ReadOnly Property PageName As String = "page"
        Friend Overrides Sub UpdatePage()
            Updates += 1
        End Sub
        Friend Overrides Sub ClosePage(Optional keepalive As Boolean = False)
            Closes.Add(keepalive)
        End Sub
    End Class

    Private Class Menu
        Inherits AxMenuVM
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Overrides ReadOnly Property PageName As String = "menu"
    End Class

    <Fact>
    Public Sub OpeningATab_ClosesTheShownPageAndUpdatesTheNewOne()
        Dim menu As New Menu
        Dim first As New Page(menu), second As New Page(menu)
        menu.Pages.Add(first)
        menu.Pages.Add(second)
        first.OpenPageCommand.Execute(Nothing)
        Dim selectionChanged As New List(Of Object)
        AddHandler first.PropertyChanged, Sub(s, e) If e.PropertyName = NameOf(AxPageVM.PageIsSelected) Then selectionChanged.Add(s)

        second.OpenPageCommand.Execute(Nothing)

        Assert.Same(second, menu.CurrentPage)
        Assert.Equal({True}, first.Closes.ToArray())
        Assert.Equal(1, second.Updates)
        Assert.False(first.PageIsSelected)
        Assert.True(second.PageIsSelected)
        Assert.Equal({CObj(first)}, selectionChanged.ToArray())

        ' The page shown again is not reopened; the menu forwards its own update and close to it.
        second.OpenPageCommand.Execute(Nothing)
        menu.UpdatePage()
        menu.ClosePage(False)
        Assert.Equal(2, second.Updates)
        Assert.Equal({False}, second.Closes.ToArray())
        Assert.False(New Page(Nothing).PageIsSelected)
    End Sub

End Class
