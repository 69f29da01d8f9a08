''' <summary>
''' Code-behind for a new-project dialog centred on the main menu that binds to a selection view
''' model, and asks it to cancel the new project when the window closes.
''' </summary>
Public Class WndNewProject
    Dim dc As ProjectPage_Selection_ViewModel
    Public Sub New(ByRef datacontext As ProjectPage_Selection_ViewModel)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Owner = App.MainMenu
        WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            Me.DataContext = datacontext
            ' dc is set only for a real view model, so a window bound to itself skips
            ' CancelNewProject on close.
            dc = datacontext
        End If

    End Sub


    Public Sub AxPopupWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        If dc IsNot Nothing Then dc.CancelNewProject()
        DataContext = Nothing
    End Sub

End Class
