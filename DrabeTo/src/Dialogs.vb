Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Message box of the program: a text and the buttons named by MbButtons. Result holds the
''' button pressed (Cancel, or No for a Yes/No question, when closed otherwise).
''' </summary>
Public Class Wnd_MsgBox
    Inherits AxPopupWindow

    ''' <summary>
    ''' Only a button click changes Result, so the default set in the constructor is what remains
    ''' when the box is closed any other way.
    ''' </summary>
    Public Property Result As MbResult

    Public Sub New(text As String, Optional buttons As MbButtons = MbButtons.Ok, Optional owner As Window = Nothing, Optional topmost As Boolean = True)
        Dim results As MbResult()
        Select Case buttons
            Case MbButtons.Yes
                results = {MbResult.Yes}
            Case MbButtons.YesNo
                results = {MbResult.Yes, MbResult.No}
            Case MbButtons.YesNoCancel
                results = {MbResult.Yes, MbResult.No, MbResult.Cancel}
            Case MbButtons.OkCancel
                results = {MbResult.Ok, MbResult.Cancel}
            Case MbButtons.ApplyCancel
                results = {MbResult.Apply, MbResult.Cancel}
            Case Else
                results = {MbResult.Ok}
        End Select
        ' The close-without-button default is Cancel if offered, else No, else the first result:
        ' YesNoCancel gives Cancel, YesNo gives No, OkCancel and ApplyCancel give Cancel, Ok gives
        ' Ok and Yes gives Yes.
        Result = If(results.Contains(MbResult.Cancel), MbResult.Cancel, If(results.Contains(MbResult.No), MbResult.No, results(0)))
        ' Build adds one button per entry of results, left to right; each click hands its result
        ' to this lambda and then closes the window.
        Dim panel = DialogLayout.Build(Me, New TextBlock With {.Text = text, .TextWrapping = TextWrapping.Wrap, .MaxWidth = 500}, results, Sub(r) Result = r)
        Content = panel
        ' The owner is set after the content is built; SetOwner may leave the box without an
        ' owner.
        DialogLayout.SetOwner(Me, owner)
        Topmost = topmost
    End Sub

    ''' <summary>
    ''' Keeps the single Ok button while still letting the caller pass owner and topmost without
    ''' naming the buttons.
    ''' </summary>
    Public Sub New(text As String, owner As Window, topmost As Boolean)
        Me.New(text, MbButtons.Ok, owner, topmost)
    End Sub

End Class

''' <summary>
''' Asks the user for a text. Result is Apply when confirmed, and OutputText holds the text.
''' </summary>
Public Class Wnd_UserInput
    Inherits AxPopupWindow

    Private ReadOnly _input As TextBox

    ''' <summary>
    ''' Cancel is the starting value, so closing by the title bar or Escape counts as cancelled;
    ''' only the Apply button sets Apply.
    ''' </summary>
    Public Property Result As MbResult = MbResult.Cancel

    ''' <summary>
    ''' Reads the text box directly, so it also returns the typed text after a cancel; callers
    ''' decide by Result.
    ''' </summary>
    Public ReadOnly Property OutputText As String
        Get
            Return _input.Text
        End Get
    End Property

    Public Sub New(prompt As String, defaultText As String, owner As Window, Optional topmost As Boolean = True)
        _input = New TextBox With {.Text = defaultText, .MinWidth = 300, .Margin = New Thickness(0, 8, 0, 0)}
        Dim body As New StackPanel
        body.Children.Add(New TextBlock With {.Text = prompt, .TextWrapping = TextWrapping.Wrap, .MaxWidth = 500})
        body.Children.Add(_input)
        Content = DialogLayout.Build(Me, body, {MbResult.Apply, MbResult.Cancel}, Sub(r) Result = r)
        DialogLayout.SetOwner(Me, owner)
        Topmost = topmost
        ' Focus is given once the window is loaded, so the user can type into the text box at
        ' once.
        AddHandler Loaded, Sub() _input.Focus()
    End Sub

End Class

''' <summary>
''' One choice offered by Wnd_Choices.
''' </summary>
Public Class ChoiceViewModel
    Inherits SelectableObject_ViewModel

    Public ReadOnly Property Title As String
    Public ReadOnly Property Description As String

    ''' <summary>
    ''' IsSelected starts from selected, so one choice can be preselected before the window is
    ''' shown.
    ''' </summary>
    Public Sub New(title As String, description As String, selected As Boolean)
        Me.Title = title
        Me.Description = description
        IsSelected = selected
    End Sub

End Class

''' <summary>
''' Asks the user to pick one of several choices. Result is Yes when a choice was made, and
''' SelectedChoice holds it.
''' </summary>
Public Class Wnd_Choices
    Inherits AxPopupWindow

    Public Property Result As MbResult = MbResult.Cancel
    Public Property SelectedChoice As ChoiceViewModel

    Public Sub New(msg As String, choices As List(Of ChoiceViewModel), owner As Window)
        Dim body As New StackPanel
        body.Children.Add(New TextBlock With {.Text = msg, .TextWrapping = TextWrapping.Wrap, .MaxWidth = 500, .Margin = New Thickness(0, 0, 0, 8)})
        For Each c In choices
            ' Each button's click handler refers to its own choice through this copy.
            Dim choice = c
            Dim b As New Button With {.Margin = New Thickness(0, 4, 0, 0), .HorizontalContentAlignment = HorizontalAlignment.Left}
            Dim t As New StackPanel With {.Margin = New Thickness(6)}
            t.Children.Add(New TextBlock With {.Text = choice.Title, .FontWeight = FontWeights.Bold})
            t.Children.Add(New TextBlock With {.Text = choice.Description, .TextWrapping = TextWrapping.Wrap})
            b.Content = t
            AddHandler b.Click, Sub()
                                    ' Clearing every other entry leaves exactly the clicked choice
                                    ' selected in the caller's list, which the caller can read
                                    ' after the window closes.
                                    For Each o In choices
                                        o.IsSelected = o Is choice
                                    Next
                                    SelectedChoice = choice
                                    Result = MbResult.Yes
                                    Close()
                                End Sub
            body.Children.Add(b)
        Next
        ' The bottom row holds only Cancel; a choice is made by the buttons in the body, which
        ' close the window themselves.
        Content = DialogLayout.Build(Me, body, {MbResult.Cancel}, Sub(r) Result = r)
        DialogLayout.SetOwner(Me, owner)
    End Sub

End Class

''' <summary>
''' Layout shared by the dialogs: the body above a row of result buttons.
''' </summary>
Friend Module DialogLayout

    ''' <summary>
    ''' The window is sized to its content and cannot be resized; results fixes the order of the
    ''' bottom buttons.
    ''' </summary>
    Friend Function Build(wnd As Window, body As UIElement, results As IEnumerable(Of MbResult), setResult As Action(Of MbResult)) As UIElement
        Dim root As New DockPanel With {.Margin = New Thickness(12)}
        Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 12, 0, 0)}
        DockPanel.SetDock(buttons, Dock.Bottom)
        For Each r In results
            Dim res = r
            Dim b As New Button With {.Content = res.ToString, .MinWidth = 75, .Margin = New Thickness(8, 0, 0, 0)}
            ' Enter presses Ok, Yes or Apply and Escape presses Cancel; a Yes/No box has no Cancel
            ' button, so Escape does not choose a result there.
            b.IsDefault = res = MbResult.Ok OrElse res = MbResult.Yes OrElse res = MbResult.Apply
            b.IsCancel = res = MbResult.Cancel
            AddHandler b.Click, Sub()
                                    setResult(res)
                                    wnd.Close()
                                End Sub
            buttons.Children.Add(b)
        Next
        ' The button row is added before the body because it is docked to the bottom, leaving the
        ' body the rest of the panel.
        root.Children.Add(buttons)
        root.Children.Add(body)
        wnd.SizeToContent = SizeToContent.WidthAndHeight
        wnd.ResizeMode = ResizeMode.NoResize
        Return root
    End Function

    Friend Sub SetOwner(wnd As Window, owner As Window)
        ' With no owner given, the application's main window is used, but only a loaded window
        ' other than the dialog itself becomes owner.
        If owner Is Nothing AndAlso Application.Current IsNot Nothing Then owner = Application.Current.MainWindow
        If owner IsNot Nothing AndAlso owner IsNot wnd AndAlso owner.IsLoaded Then wnd.Owner = owner
    End Sub

End Module
