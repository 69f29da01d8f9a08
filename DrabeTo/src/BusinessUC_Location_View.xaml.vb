' Code-behind adding a Boolean IsReadOnly dependency property, defaulting to False, so XAML can
' bind or style against it.
Imports System.Windows
Imports System.Windows.Controls


Public Class BusinessUC_Location_View

  ''' <summary>
  ''' Registered with this class as owner; the CLR property below only wraps GetValue and SetValue.
  ''' </summary>
  Public Shared IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(BusinessUC_Location_View), New PropertyMetadata(False))

  Public Property IsReadOnly As Boolean
    Get
      Return GetValue(IsReadOnlyProperty)
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsReadOnlyProperty, value)
    End Set
  End Property

End Class
