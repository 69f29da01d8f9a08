Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Base of the program's windows. CanMinimize switches the minimize button off (ResizeMode).
''' </summary>
Public Class AxWindow
    Inherits Window

    Public Property CanMinimize As Boolean
        Get
            Return ResizeMode <> ResizeMode.NoResize AndAlso ResizeMode <> ResizeMode.CanResize
        End Get
        Set(value As Boolean)
            If value Then
                ResizeMode = ResizeMode.CanResizeWithGrip
            Else
                ResizeMode = ResizeMode.NoResize
            End If
        End Set
    End Property

    ''' <summary>
    ''' False shows the window without its icon (a tool window's title bar).
    ''' </summary>
    Public Property ShowIcon As Boolean
        Get
            Return WindowStyle <> WindowStyle.ToolWindow
        End Get
        Set(value As Boolean)
            WindowStyle = If(value, WindowStyle.SingleBorderWindow, WindowStyle.ToolWindow)
        End Set
    End Property

End Class

''' <summary>
''' Base of the dialogs opened over the main window. Escape closes it through CloseSub, which a
''' dialog overrides to close in its own way.
''' </summary>
Public Class AxPopupWindow
    Inherits Window

    Public Sub New()
        ShowInTaskbar = False
        WindowStartupLocation = WindowStartupLocation.CenterOwner
    End Sub

    Public Overridable Sub CloseSub()
        Close()
    End Sub

    ''' <summary>
    ''' False shows the window without its icon (a tool window's title bar).
    ''' </summary>
    Public Property ShowIcon As Boolean
        Get
            Return WindowStyle <> WindowStyle.ToolWindow
        End Get
        Set(value As Boolean)
            WindowStyle = If(value, WindowStyle.SingleBorderWindow, WindowStyle.ToolWindow)
        End Set
    End Property

    Protected Overrides Sub OnKeyDown(e As System.Windows.Input.KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.Key = System.Windows.Input.Key.Escape Then
            e.Handled = True
            CloseSub()
        End If
    End Sub

End Class

''' <summary>
''' Base of the menu views: the view of an AxMenuVM (its tab strip and current page).
''' </summary>
Public Class AxMenu
    Inherits UserControl

End Class
