' Popup window centred on MainWindow that shows one of three pages: dive comments, general
' comments or bailout. Each page button hides the other pages and disables itself while enabling
' the other two, so the disabled button marks the visible page. Closing is routed to the view
' model's CancelCommand.
Imports System.Windows
Imports System.Windows.Controls

Public Class WndLogComments_View
  Inherits AxPopupWindow

  Public Sub New(ByRef datacontext As WndLogComments_ViewModel)

    ' This call is required by the designer.
    InitializeComponent()

    Owner = MainWindow
    WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

    ' With no view model the window binds to itself, and the cast in Button_Click then fails
    ' inside its Try.
    If datacontext Is Nothing Then
      Me.DataContext = Me
    Else
      Me.DataContext = datacontext
    End If
  End Sub
  ''' <summary>
  ''' Runs CancelCommand only when CanExecute allows it. Any exception is swallowed, including a
  ''' failed cast or a Nothing DataContext.
  ''' </summary>
  Public Sub Button_Click(sender As Object, e As RoutedEventArgs)
    Try
      Dim vm As WndLogComments_ViewModel = DataContext
      If (vm.CancelCommand.CanExecute(Nothing)) Then
        vm.CancelCommand.Execute(Nothing)
      End If
    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' The base class's close request takes the same cancel path as the button; e is Nothing, which
  ''' Button_Click never reads.
  ''' </summary>
  Public Overrides Sub CloseSub()
    Button_Click(Me, Nothing)
  End Sub

  Public Sub BtnDiveComments_Click(sender As Object, e As RoutedEventArgs)
    BtnDiveComments.IsEnabled = False
    BtnGeneralComments.IsEnabled = True
    BtnBailout.IsEnabled = True

    PageDiveComments.Visibility = Visibility.Visible
    PageGeneralComments.Visibility = Visibility.Hidden
    PageBailout.Visibility = Visibility.Hidden
  End Sub
  Public Sub BtnGeneralComments_Click(sender As Object, e As RoutedEventArgs)
    BtnDiveComments.IsEnabled = True
    BtnGeneralComments.IsEnabled = False
    BtnBailout.IsEnabled = True

    PageDiveComments.Visibility = Visibility.Hidden
    PageGeneralComments.Visibility = Visibility.Visible
    PageBailout.Visibility = Visibility.Hidden
  End Sub
  Public Sub BtnBailout_Click(sender As Object, e As RoutedEventArgs)
    BtnDiveComments.IsEnabled = True
    BtnGeneralComments.IsEnabled = True
    BtnBailout.IsEnabled = False

    PageDiveComments.Visibility = Visibility.Hidden
    PageGeneralComments.Visibility = Visibility.Hidden
    PageBailout.Visibility = Visibility.Visible
  End Sub

End Class
