' Dashboard user control with the same four bindable properties as DashBoardUC3_View: camera,
' active dive, diver and new-dive command. Here they are registered with DashBoardUC_View as
' owner, so the two controls' properties stay separate. Each wrapper only forwards to GetValue or
' SetValue, and each value defaults to Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports LicenseLibrary

Public Class DashBoardUC_View
    Inherits UserControl

    ''' <summary>
    ''' Registering the owner as this class rather than DashBoardUC3_View keeps a binding on one
    ''' control from affecting the other.
    ''' </summary>
    Public Shared VideoProperty As DependencyProperty = DependencyProperty.Register(My.Resources.cmnVideo, GetType(Camera_ViewModel), GetType(DashBoardUC_View), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' The getter returns the Object from GetValue, and it is converted implicitly to
    ''' Camera_ViewModel. The registered type guarantees that conversion holds.
    ''' </summary>
    Public Property Video() As Camera_ViewModel
        Get
            Return GetValue(VideoProperty)
        End Get
        Set(value As Camera_ViewModel)
            SetValue(VideoProperty, value)
        End Set
    End Property
    Public Shared DiveProperty As DependencyProperty = DependencyProperty.Register(My.Resources.cmnDive, GetType(Dive_Active_ViewModel), GetType(DashBoardUC_View), New PropertyMetadata(Nothing))
    Public Property Dive() As Dive_Active_ViewModel
        Get
            Return GetValue(DiveProperty)
        End Get
        Set(value As Dive_Active_ViewModel)
            SetValue(DiveProperty, value)
        End Set
    End Property
    Public Shared DiverProperty As DependencyProperty = DependencyProperty.Register(My.Resources.cmnDiver, GetType(Diver), GetType(DashBoardUC_View), New PropertyMetadata(Nothing))
    Public Property Diver() As Diver
        Get
            Return GetValue(DiverProperty)
        End Get
        Set(value As Diver)
            SetValue(DiverProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The type is ICommand, so any command implementation can be bound. Without a binding the
    ''' property stays Nothing.
    ''' </summary>
    Public Shared NewDiveCommandProperty As DependencyProperty = DependencyProperty.Register(My.Resources.cmnNewDiveCommand, GetType(ICommand), GetType(DashBoardUC_View), New PropertyMetadata(Nothing))
    Public Property NewDiveCommand() As ICommand
        Get
            Return GetValue(NewDiveCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(NewDiveCommandProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Setting properties before InitializeComponent has built the visual tree is not supported by
    ''' this constructor.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

End Class
