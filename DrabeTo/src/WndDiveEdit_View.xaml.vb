' Edit window owned by the main window that works with one of two view model types, picked by the
' constructor overload. Each constructor stores its argument in the matching field and leaves the
' other field Nothing. The Apply, Cancel and Closed handlers act on whichever field is set.
Imports System.Windows
Imports System.Windows.Controls

Public Class WndDiveEdit_View
    Inherits AxWindow
    Dim VM_DDUC As DiveUC_DiveDescription_ViewModel
    Dim VM_Planning As DiveSubPage_DivePlanning_ViewModel

    Public Sub New(ByRef datacontext As DiveUC_DiveDescription_ViewModel)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.Owner = AppGlobals.MainWindow
        Me.CanMinimize = False
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner

        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            VM_DDUC = datacontext
            Me.DataContext = datacontext
        End If


    End Sub


    Public Sub New(ByRef datacontext As DiveSubPage_DivePlanning_ViewModel)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.Owner = AppGlobals.MainWindow
        Me.CanMinimize = False
        Me.WindowStartupLocation = WindowStartupLocation.CenterOwner

        If datacontext Is Nothing Then
            Me.DataContext = Me
        Else
            VM_Planning = datacontext
            Me.DataContext = datacontext
        End If

    End Sub
    Public Sub AxWindow_Closed(sender As Object, e As EventArgs)
        ' This runs on every close, after Apply as well as after Cancel, so a planning view model
        ' is always told to close its subpage with False.
        If VM_Planning IsNot Nothing Then VM_Planning.CloseSubPage(false)
        Me.DataContext = Nothing
    End Sub

   

    Public Sub BtnApply_Click(sender As Object, e As RoutedEventArgs)
        ' The constructors set at most one field, so at most one view model applies its changes
        ' before the window closes; Cancel closes without applying.
        If VM_DDUC IsNot Nothing Then VM_DDUC.ApplyChanges()
        If VM_Planning IsNot Nothing Then VM_Planning.ApplyChanges()
        Me.Close()
    End Sub
    Public Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub


End Class
