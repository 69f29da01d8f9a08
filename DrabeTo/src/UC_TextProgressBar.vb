Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Step bar of a dive: its items are the step names, Value the progress in percent. The inner
''' ItemsControl of its template has this control as TemplatedParent (see UC_TextProgressBar_Converters).
''' </summary>
Public Class UC_TextProgressBar
    Inherits ItemsControl

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(NameOf(Value), GetType(Integer), GetType(UC_TextProgressBar), New PropertyMetadata(0))

    Public Property Value As Integer
        Get
            Return CInt(GetValue(ValueProperty))
        End Get
        Set(value As Integer)
            SetValue(ValueProperty, value)
        End Set
    End Property

End Class
