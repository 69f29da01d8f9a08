Imports System.Windows

''' <summary>
''' View model of the main window: the page the navigator shows, the dive dashboard, the top bar,
''' full screen and menu tabs. Navigation is in WndMain_ViewModel.Navigation.vb.
''' </summary>
Partial Public Class WndMain_ViewModel
    Inherits ObservableObject

    Private _isFullScreen As Boolean
    Private _diveDashboard As FrameworkElement

    Public ReadOnly Property TopMenu As New TopMenu_ViewModel

    ''' <summary>
    ''' The texts of the language chosen, for the views.
    ''' </summary>
    Public ReadOnly Property Strings As ILanguageStrings
        Get
            Return A.AppState.GetAPP_Settings.Strings
        End Get
    End Property

    ''' <summary>
    ''' Set by Config.IsFullScreen; the window goes full screen (no border, maximized).
    ''' </summary>
    Public Property IsFullScreen As Boolean
        Get
            Return _isFullScreen
        End Get
        Set(value As Boolean)
            _isFullScreen = value
            NotifyPropertyChanged(NameOf(IsFullScreen))
        End Set
    End Property

    Public ReadOnly Property IsMenuTabs As Boolean
        Get
            Return A.AppState.GetAPP_Settings IsNot Nothing AndAlso A.AppState.GetAPP_Settings.IsMenuTabs
        End Get
    End Property

    ''' <summary>
    ''' The dashboard of the active dives shown beside the pages.
    ''' </summary>
    Public Property DiveDashboard As FrameworkElement
        Get
            Return _diveDashboard
        End Get
        Set(value As FrameworkElement)
            _diveDashboard = value
            NotifyPropertyChanged(NameOf(DiveDashboard))
        End Set
    End Property

    Public Sub New()
        If A.AppState.GetAPP_Settings IsNot Nothing Then _isFullScreen = A.AppState.GetAPP_Settings.IsFullScreen
    End Sub

End Class
