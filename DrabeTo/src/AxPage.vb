' Runs a one-second animation from 0 to 1 on the control when it loads, but only if the CanAnimate
' dependency property (default True) is set and the rendering tier is 2.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports TextResources

Public Class AxPage
    Inherits System.Windows.Controls.UserControl

    Public Shared CanAnimateProperty As DependencyProperty = DependencyProperty.Register(StringTable.RegisteredName(), GetType(Boolean), GetType(AxPage), New PropertyMetadata(True))

    Public Sub New()
    End Sub

    Public Shared ReadOnly Property SupportsHardwareAcceleration As Boolean
        Get
            ' The tier sits in the high word of RenderCapability.Tier, so shifting by 16 gives 0,
            ' 1 or 2; only tier 2 passes.
            If (RenderCapability.Tier >> 16) > 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property CanAnimate As Boolean
        Get
            Return DirectCast(GetValue(CanAnimateProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CanAnimateProperty, value)
        End Set
    End Property

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If CanAnimate And SupportsHardwareAcceleration Then
            Dim board As New Storyboard()
            Dim animation As New DoubleAnimation()
            animation.Duration = New Duration(TimeSpan.FromSeconds(1))
            animation.From = 0.0
            animation.To = 1.0
            Storyboard.SetTargetProperty(animation, New PropertyPath(StringTable.AnimatedPropertyPath()))
            board.Children.Add(animation)
            ' Visibility is changed only on this path; when no animation runs, it stays as set.
            Visibility = Visibility.Visible
            ' The animation has no explicit target, so Begin(Me) applies the property path to this
            ' control.
            board.Begin(Me)
        End If
    End Sub

End Class
