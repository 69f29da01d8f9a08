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

End Class
