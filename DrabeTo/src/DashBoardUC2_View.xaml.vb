' Code-behind for a user control that exposes four dependency properties (a camera view model, an
' active dive view model, a diver and a new-dive command) so a parent can bind them and the
' control's markup can read them. Each property wrapper only forwards to GetValue or SetValue on
' its registered field, and each one defaults to Nothing until it is set.
Imports System.ComponentModel
Imports System.Windows

Partial Public Class DashBoardUC2_View : Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The registered name must equal the wrapper property's name, because XAML bindings go through
    ''' the dependency property system directly and skip the wrapper.
    ''' </summary>
    Public Shared VideoProperty As DependencyProperty = DependencyProperty.Register("Video", GetType(Camera_ViewModel), GetType(DashBoardUC2_View), New PropertyMetadata(Nothing))
    Public Shared DiveProperty As DependencyProperty = DependencyProperty.Register("Dive", GetType(Dive_Active_ViewModel), GetType(DashBoardUC2_View), New PropertyMetadata(Nothing))
    Public Shared DiverProperty As DependencyProperty = DependencyProperty.Register("Diver", GetType(Diver), GetType(DashBoardUC2_View), New PropertyMetadata(Nothing))
    Public Shared NewDiveCommandProperty As DependencyProperty = DependencyProperty.Register("NewDiveCommand", GetType(System.Windows.Input.ICommand), GetType(DashBoardUC2_View), New PropertyMetadata(Nothing))
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Property Video As Camera_ViewModel
        Get
            ' Returns Nothing while no value has been set or bound, because the metadata default
            ' is Nothing.
            Return CType(GetValue(VideoProperty), Camera_ViewModel)
        End Get
        Set(value As Camera_ViewModel)
            SetValue(VideoProperty, value)
        End Set
    End Property

    Public Property Dive As Dive_Active_ViewModel
        Get
            Return CType(GetValue(DiveProperty), Dive_Active_ViewModel)
        End Get
        Set(value As Dive_Active_ViewModel)
            SetValue(DiveProperty, value)
        End Set
    End Property

    Public Property Diver As Diver
        Get
            Return CType(GetValue(DiverProperty), Diver)
        End Get
        Set(value As Diver)
            SetValue(DiverProperty, value)
        End Set
    End Property

    Public Property NewDiveCommand As System.Windows.Input.ICommand
        Get
            Return CType(GetValue(NewDiveCommandProperty), System.Windows.Input.ICommand)
        End Get
        Set(value As System.Windows.Input.ICommand)
            SetValue(NewDiveCommandProperty, value)
        End Set
    End Property
End Class
