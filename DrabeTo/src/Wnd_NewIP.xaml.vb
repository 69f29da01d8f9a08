' Shows a modal popup that collects an IPv4 address in four text boxes, plus a port box when
' requested, with the window as its own binding source. Each address setter stores the typed text
' and moves focus to the next box once three characters are present. It then raises change
' notifications for itself and for the computed OutputIP. OutputIP builds the dotted string,
' putting zero in place of blank parts. Key handling admits only digits and editing keys. Callers
' read Result after ShowDialog returns, and it is Apply only when the apply command ran.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Input

Public Class Wnd_NewIP
    Inherits AxPopupWindow
    Implements INotifyPropertyChanged

    Private Cancel_Command As SimpleCommand = New SimpleCommand(Sub(d) Cancel())
    Private Apply_Command As SimpleCommand = New SimpleCommand(Sub(d) Apply())
    Private _ip1 As String = CONSTANT.EMPTY_STRING
    Private _ip2 As String = CONSTANT.EMPTY_STRING
    Private _ip3 As String = CONSTANT.EMPTY_STRING
    Private _ip4 As String = CONSTANT.EMPTY_STRING
    ''' <summary>
    ''' Unlike the four address parts, which start empty, the port part starts from the zero
    ''' constant.
    ''' </summary>
    Private _ip5 As String = CONSTANT.NUMBER_ZERO
    Private _text As String
    ''' <summary>
    ''' Starts as Cancel, so a window closed without Apply reports Cancel.
    ''' </summary>
    Private _result As MbResult = MbResult.Cancel
    Private _port As Boolean

    Sub New(text As String, _showport As Boolean, Optional ByRef owner As Window = Nothing)
        InitializeComponent()
        _port = _showport
        ' Falls back to the application's main window so that CenterOwner always has an owner to
        ' center on.
        If IsNothing(owner) Then
            Me.Owner = Application.Current.MainWindow
        Else
            Me.Owner = owner
        End If

        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner
        ' Binding to itself lets the XAML reach IP1 to IP5, OutputIP and the two commands
        ' directly.
        Me.DataContext = Me
        _text = text
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return _text
        End Get
    End Property

    Public ReadOnly Property Result As MbResult
        Get
            Return _result
        End Get
    End Property

    Public Property IP1 As String
        Get
            Return _ip1
        End Get

        Set(ByVal value As String)
            _ip1 = value
            ' Auto-advance: typing a third digit, as in "192", sends focus to the second box.
            If _ip1.Length >= 3 Then
                Tb2.Focus()
            End If
            NotifyPropertyChanged()
            ' OutputIP has no backing field, so every part change must announce it for its binding
            ' to refresh.
            NotifyPropertyChanged("OutputIP")
        End Set
    End Property
    Public Property IP2 As String
        Get
            Return _ip2
        End Get

        Set(value As String)
            _ip2 = value
            If _ip2.Length >= 3 Then
                Tb3.Focus()
            End If
            NotifyPropertyChanged()
            NotifyPropertyChanged("OutputIP")
        End Set
    End Property
    Public Property IP3 As String
        Get
            Return _ip3
        End Get

        Set(value As String)
            _ip3 = value
            If _ip3.Length >= 3 Then
                Tb4.Focus()
            End If
            NotifyPropertyChanged()
            NotifyPropertyChanged("OutputIP")
        End Set
    End Property
    Public Property IP4 As String
        Get
            Return _ip4
        End Get

        Set(value As String)
            _ip4 = value
            ' Moves on to the port box even when ShowPort is False.
            If _ip4.Length >= 3 Then
                Tb5.Focus()
            End If
            NotifyPropertyChanged()
            NotifyPropertyChanged("OutputIP")
        End Set
    End Property
    Public Property IP5 As String
        Get
            Return _ip5
        End Get

        Set(value As String)
            ' As the last box, the port part has no auto-advance.
            _ip5 = value
            NotifyPropertyChanged()
            NotifyPropertyChanged("OutputIP")
        End Set
    End Property

    Public ReadOnly Property ShowPort As Boolean
        Get
            Return _port
        End Get
    End Property

    Public ReadOnly Property OutputIP As String
        Get
            ' Each blank or whitespace part becomes zero, and each filled part is joined with the
            ' DOT constant. Four filled parts give four segments, and blank parts give zero
            ' segments in their places.
            Dim ip As String
            If String.IsNullOrWhiteSpace(IP1) Then
                ip = CONSTANT.NUMBER_ZERO
            Else
                ip = IP1
            End If
            If String.IsNullOrWhiteSpace(IP2) Then
                ip += CONSTANT.NUMBER_ZERO_WITH_DOT
            Else
                ip += CONSTANT.DOT & IP2
            End If
            If String.IsNullOrWhiteSpace(IP3) Then
                ip += CONSTANT.NUMBER_ZERO_WITH_DOT
            Else
                ip += CONSTANT.DOT & IP3
            End If
            If String.IsNullOrWhiteSpace(IP4) Then
                ip += CONSTANT.NUMBER_ZERO_WITH_DOT
            Else
                ip += CONSTANT.DOT & IP4
            End If
            ' The colon and port are appended only in port mode, so the same parts give a plain
            ' address otherwise.
            If ShowPort Then
                If String.IsNullOrWhiteSpace(IP5) Then
                    ip += CONSTANT.COLON & CONSTANT.NUMBER_ZERO
                Else
                    ip += CONSTANT.COLON & IP5
                End If
            End If
            Return ip
        End Get
    End Property

    Public ReadOnly Property Buttons As MbButtons
        Get
            Return MbButtons.ApplyCancel
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return Cancel_Command
        End Get
    End Property
    Public ReadOnly Property ApplyCommand As ICommand
        Get
            Return Apply_Command
        End Get
    End Property

    Sub Cancel()
        _result = MbResult.Cancel
        Me.Close()
    End Sub

    Sub Apply()
        _result = MbResult.Apply
        Me.Close()
    End Sub

    ''' <summary>
    ''' Routes the base class's close path through Cancel, so that path records Cancel rather than
    ''' leaving Result untouched.
    ''' </summary>
    Public Overrides Sub CloseSub()
        Cancel()
    End Sub

    Public Overloads Sub ShowDialog()
        ' Checked from IP4 backward, focus lands after the last filled part. For example, with
        ' only IP1 and IP2 filled, Tb3 gets focus. This must run before MyBase.ShowDialog, which
        ' blocks until the window closes.
        If IP4 <> CONSTANT.EMPTY_STRING Then
            Tb5.Focus()
        ElseIf IP3 <> CONSTANT.EMPTY_STRING Then
            Tb4.Focus()
        ElseIf IP2 <> CONSTANT.EMPTY_STRING Then
            Tb3.Focus()
        ElseIf IP1 <> CONSTANT.EMPTY_STRING Then
            Tb2.Focus()
        Else
            Tb1.Focus()
        End If
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' CallerMemberName supplies the calling setter's name when no argument is given.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub TB_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' For dead-key input, the real key is carried in DeadCharProcessedKey, so that key is the
        ' one filtered.
        If e.Key = Key.DeadCharProcessed Then
            If Not IsValidDescriptionKey(e.DeadCharProcessedKey) Then
                e.Handled = True
            End If
        Else
            ' Marking a disallowed key as handled suppresses its input, so letters and the period
            ' never reach the box.
            If Not IsValidDescriptionKey(e.Key) Then
                e.Handled = True
            End If
            If e.Key = Key.Enter Then
                ' And binds tighter than Or here, so Enter advances from Tb1 to Tb3 always, from
                ' Tb4 only in port mode, and never from Tb5.
                If sender Is Tb1 Or sender Is Tb2 Or sender Is Tb3 Or sender Is Tb4 And ShowPort Then
                    sender.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                End If
            ElseIf e.Key = Key.Back Then
                ' Backspace in an empty box after the first one moves to the previous box. It is
                ' marked handled so it does not act again there.
                If sender Is Tb2 AndAlso Tb2.Text.Length = 0 OrElse sender Is Tb3 AndAlso Tb3.Text.Length = 0 OrElse sender Is Tb4 AndAlso Tb4.Text.Length = 0 OrElse sender Is Tb5 AndAlso Tb5.Text.Length = 0 Then
                    sender.MoveFocus(New TraversalRequest(FocusNavigationDirection.Previous))
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    Public Sub Tb_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Makes calls to Focus() also move keyboard focus, so typing goes to the box just
        ' selected.
        Keyboard.Focus(sender)
    End Sub

    Function IsValidDescriptionKey(ByVal key As Key) As Boolean
        Select Case key
            ' Editing and navigation keys are allowed first, before the digit ranges below are
            ' checked.
            Case Key.Left, Key.Right, Key.Back, Key.Delete, Key.Tab, Key.Enter
                Return True
        End Select
        Select Case key
            Case Key.D0 To Key.D9 '数字的0到9
                Return True
            Case Key.NumPad0 To Key.NumPad9 '小键盘上的0到9
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
