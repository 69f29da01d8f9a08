Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' One comment or bailout value of a dive. Comments show their text, bailout values their
''' pressure and unit. Edits go straight to the dive's entry unless the owner page is locked.
''' </summary>
Public Class TimeStampedString_ViewModel
    Inherits ObservableObject

    Private ReadOnly _item As TimeStampedString
    Private ReadOnly _owner As DiveSubPage_Comments_ViewModel

    Public ReadOnly Property ShowText As Boolean
    Public ReadOnly Property ShowPressure As Boolean

    Public Sub New(item As TimeStampedString, owner As DiveSubPage_Comments_ViewModel, showtext As Boolean, showpressure As Boolean)
        _item = item
        _owner = owner
        Me.ShowText = showtext
        Me.ShowPressure = showpressure
    End Sub

    Public ReadOnly Property Locked As Boolean
        Get
            Return _owner IsNot Nothing AndAlso _owner.DescriptionLocked
        End Get
    End Property

    Public ReadOnly Property TimeStamp As Date
        Get
            Return _item.TimeStamp
        End Get
    End Property
    Public ReadOnly Property TimeStampStr As String
        Get
            Return StringUtilities.TimeTS(_item.TimeStamp, True, My.Settings.TimeFormat)
        End Get
    End Property
    Public Property Value As String
        Get
            Return _item.Value
        End Get
        Set(value As String)
            If Locked Then Return
            _item.Value = value
            NotifyPropertyChanged(NameOf(Me.Value))
        End Set
    End Property
    Public ReadOnly Property Value2 As String
        Get
            Return _item.Value2
        End Get
    End Property
End Class

''' <summary>
''' Behind the log comments window: the dive's comments and bailout values, and the project's
''' general comments. Cancel closes the window showing it.
''' </summary>
Public Class WndLogComments_ViewModel
    Inherits ObservableObject

    Public ReadOnly Property Dive As AxDive
    Public ReadOnly Property CommentsVM As DiveSubPage_Comments_ViewModel

    Public Sub New(d As AxDive, Optional lock As Boolean = False)
        Dive = d
        CommentsVM = New DiveSubPage_Comments_ViewModel(d, lock)
    End Sub

    Public Property GeneralComments As String
        Get
            Return If(Dive.Project Is Nothing, String.Empty, Dive.Project.Comments)
        End Get
        Set(value As String)
            If Dive.Project Is Nothing OrElse CommentsVM.DescriptionLocked Then Return
            Dive.Project.Comments = value
            NotifyPropertyChanged(NameOf(GeneralComments))
        End Set
    End Property

    Public ReadOnly Property CancelCommand As ICommand = New SimpleCommand(Sub() Cancel())

    Private Sub Cancel()
        CommentsVM.CloseSubPage()
        For Each w As Window In Application.Current.Windows
            If w.DataContext Is Me Then
                w.DataContext = Nothing
                w.Close()
                Exit For
            End If
        Next
    End Sub
End Class

''' <summary>
''' Behind the new-dive window: the diver and the distance of his depth sensor to his chest (m,
''' positive above the chest).
''' </summary>
Public Class WndDiveNew_ViewModel
    Inherits ObservableObject

    Public ReadOnly Property Diver As AxEmployee

    Public Sub New(diver As AxEmployee)
        Me.Diver = diver
    End Sub

    Public Property ChestDistance As Double
        Get
            Return Diver.SensorToChestDistance_cm / 100
        End Get
        Set(value As Double)
            Diver.SensorToChestDistance_cm = value * 100
            NotifyPropertyChanged(NameOf(ChestDistance))
        End Set
    End Property
End Class

''' <summary>
''' A number box: arrow keys and the mouse wheel step the value by Increment; typed text is taken
''' when it parses. ValueChanged follows every change of Value.
''' </summary>
Public Class UC_NumericUpDown
    Inherits Controls.TextBox

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(NameOf(Value), GetType(Double), GetType(UC_NumericUpDown),
        New FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged))
    Public Property Value As Double
        Get
            Return CDbl(GetValue(ValueProperty))
        End Get
        Set(value As Double)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property Increment As Double = 0.01

    Public Event ValueChanged As EventHandler

    Public Sub New()
        Text = Value.ToString
    End Sub

    Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim nud = DirectCast(d, UC_NumericUpDown)
        If nud.Text <> nud.Value.ToString Then nud.Text = nud.Value.ToString
        nud.RaiseValueChanged()
    End Sub

    Private Sub RaiseValueChanged()
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        If e.Key = Key.Up Then
            Value += Increment
            e.Handled = True
        ElseIf e.Key = Key.Down Then
            Value -= Increment
            e.Handled = True
        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
        Value += Math.Sign(e.Delta) * Increment
        e.Handled = True
    End Sub

    Protected Overrides Sub OnTextChanged(e As Controls.TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        Dim v As Double
        If Double.TryParse(Text, v) AndAlso v <> Value Then Value = v
    End Sub
End Class
