' License popup centered on the main window whose button runs the view model's cancel-creation
' command when that command can execute.
Imports System.Windows

Public Class WndNewLicense_View
    Inherits AxPopupWindow
    Public Sub New(ByRef datacontext As OptionsPage_License_ViewModel)
        InitializeComponent()

        Me.Owner = AppGlobals.MainWindow
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner
        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            Me.DataContext = datacontext
        End If

    End Sub

    Public Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Any exception is swallowed, including the cast failing when DataContext is not a license
        ' view model.
        Try
            Dim VM As OptionsPage_License_ViewModel = Me.DataContext
            If VM.CancelCreationCommand.CanExecute(Nothing) Then VM.CancelCreationCommand.Execute(Nothing)

        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub CloseSub()
        ' CloseSub reuses the button handler, so closing this way runs the cancel command too.
        Button_Click(Me, Nothing)
    End Sub


End Class
