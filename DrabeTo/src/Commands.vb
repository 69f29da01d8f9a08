Imports System.ComponentModel
Imports System.Windows.Input

''' <summary>
''' Command whose enabled state comes from a predicate. The state is asked again when the owner
''' raises the named property (or all properties), and whenever WPF re-queries its commands.
''' </summary>
Public Class ConditionalCommand
    Implements ICommand

    Private ReadOnly _execute As Action(Of Object)
    Private ReadOnly _canExecute As Func(Of Object, Boolean)
    Private _canExecuteChanged As EventHandler

    ''' <summary>
    ''' Without an owner, the state is asked again only when WPF re-queries commands or
    ''' RaiseCanExecuteChanged is called.
    ''' </summary>
    Public Sub New(execute As Action(Of Object), canExecute As Func(Of Object, Boolean), Optional owner As INotifyPropertyChanged = Nothing, Optional propertyName As String = Nothing)
        _execute = execute
        _canExecute = canExecute
        If owner IsNot Nothing Then
            ' The handler is never removed, so the owner keeps a reference to this command for as
            ' long as the owner lives.
            AddHandler owner.PropertyChanged, Sub(sender, e)
                                                  ' An empty name means all properties changed, and a
                                                  ' missing propertyName reacts to every change; with
                                                  ' propertyName "SelectedReference", a raise of
                                                  ' "Editor" is ignored.
                                                  If String.IsNullOrEmpty(e.PropertyName) OrElse propertyName Is Nothing OrElse e.PropertyName = propertyName Then
                                                      RaiseCanExecuteChanged()
                                                  End If
                                              End Sub
        End If
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            ' Each handler is kept in the own list for RaiseCanExecuteChanged and also hooked to
            ' RequerySuggested, so both paths reach it.
            _canExecuteChanged = CType([Delegate].Combine(_canExecuteChanged, value), EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            ' Removal undoes both registrations so neither path keeps calling the handler.
            _canExecuteChanged = CType([Delegate].Remove(_canExecuteChanged, value), EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            ' Only the own list is invoked here; the check covers the case of no subscribers.
            If _canExecuteChanged IsNot Nothing Then _canExecuteChanged.Invoke(sender, e)
        End RaiseEvent
    End Event

    Public Sub RaiseCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' Without a predicate the command is always enabled.
        If _canExecute Is Nothing Then Return True
        Return _canExecute(parameter)
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' The state is checked again here, so a call made while disabled does nothing.
        If CanExecute(parameter) Then _execute(parameter)
    End Sub

End Class

''' <summary>
''' Command that is always enabled.
''' </summary>
Public Class SimpleCommand
    Implements ICommand

    Private ReadOnly _execute As Action(Of Object)

    Public Sub New(execute As Action(Of Object))
        _execute = execute
    End Sub

    ''' <summary>
    ''' Never raised, since the state never changes.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' Runs with no enabled check, because CanExecute is always True.
        _execute(parameter)
    End Sub

End Class

''' <summary>
''' True for False and False for True (a locked page's tab is disabled).
''' </summary>
Public Class InverseBooleanConverter
    Implements System.Windows.Data.IValueConverter

    ''' <summary>
    ''' One shared instance is enough because the converter holds no state.
    ''' </summary>
    Public Shared ReadOnly Property Instance As New InverseBooleanConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Inverting back the same way makes the mapping its own inverse.
        Return Not CBool(value)
    End Function
End Class

''' <summary>
''' Menu tabs run across (True), the page list down (False).
''' </summary>
Public Class TabsOrientationConverter
    Implements System.Windows.Data.IValueConverter

    Public Shared ReadOnly Property Instance As New TabsOrientationConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' True gives Horizontal (tabs across), False gives Vertical (page list down).
        Return If(CBool(value), System.Windows.Controls.Orientation.Horizontal, System.Windows.Controls.Orientation.Vertical)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' DoNothing leaves the source unchanged when the target changes.
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
