Imports System.Windows.Controls.Primitives
Public Class WndMain_View

    ''' <summary>
    ''' DataContext is set after InitializeComponent so bindings resolve against the given view
    ''' model.
    ''' </summary>
    Public Sub New(ByVal vm As WndMain_ViewModel)
        InitializeComponent()
        Me.DataContext = vm
    End Sub

    ''' <summary>
    ''' Called by Config when the menu-tabs setting changes: the menus show their pages as tabs.
    ''' </summary>
    Friend Sub MenuTabs()
        CType(DataContext, WndMain_ViewModel).NotifyMenuTabs()
    End Sub

End Class
