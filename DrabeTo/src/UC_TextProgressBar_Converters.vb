' Converters that let an item inside UC_TextProgressBar work out, from its own ContentPresenter,
' how it relates to a progress step given as a percentage. Each one finds the owning ItemsControl
' with ItemsControlFromItemContainer and the item's index from its ItemContainerGenerator. Two of
' them turn that index into a percent boundary using the item count of the templated-parent
' UC_TextProgressBar, and compare it with the step passed as the second binding value. Every
' ConvertBack returns Nothing, so these bindings only work one way.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

'--------------------------------------------------------------------------------------------------------------------------------------------------
Public Class UC_TextProgressBar_ConvIsProgressed : Implements IMultiValueConverter
    ''' <summary>
    ''' Expects a ContentPresenter and an Integer step, and collapses on anything else; the
    ''' parameter must parse as a Boolean.
    ''' </summary>
    Public Function Convert(values As Object(), targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        If TypeOf (values(0)) IsNot ContentPresenter OrElse TypeOf (values(1)) IsNot Integer Then Return Visibility.Collapsed

        Dim bShowText As Boolean = System.Convert.ToBoolean(parameter.ToString)
        Dim ContentPresenter As ContentPresenter = TryCast(values(0), ContentPresenter)
        Dim iCurrentStep As Integer = CInt(values(1))

        Dim ItemsControl As ItemsControl = ItemsControl.ItemsControlFromItemContainer(ContentPresenter)
        If ItemsControl Is Nothing Then Return Visibility.Collapsed

        Dim iCurrentItem As Integer = ItemsControl.ItemContainerGenerator.IndexFromContainer(ContentPresenter)
        ' When text is shown, the item's end boundary is used instead of its start. With 4 items
        ' and index 1, the percent is 50 rather than 25, so a step of 30 gives Collapsed instead
        ' of Visible.
        If bShowText Then iCurrentItem += 1
        Dim UCsb As UC_TextProgressBar = TryCast(ItemsControl.TemplatedParent, UC_TextProgressBar)

        ' CInt rounds the fractional percent, for example 1/3*100 becomes 33.
        Dim iCurrentPercent As Integer = CInt((iCurrentItem) / UCsb.Items.Count * 100)

        Return If(iCurrentPercent < iCurrentStep, Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
'--------------------------------------------------------------------------------------------------------------------------------------------------
Public Class UC_TextProgressBar_ConvIsLastItem : Implements IValueConverter
    ''' <summary>
    ''' Returns True only for the container at the last index of its owning ItemsControl, and False
    ''' when the value has no owner.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim ContentPresenter As ContentPresenter = TryCast(value, ContentPresenter)
        Dim ItemsControl As ItemsControl = ItemsControl.ItemsControlFromItemContainer(ContentPresenter)
        If ItemsControl Is Nothing Then Return False

        Dim iCurrentItem As Integer = ItemsControl.ItemContainerGenerator.IndexFromContainer(ContentPresenter)

        Return iCurrentItem = ItemsControl.Items.Count - 1
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
'--------------------------------------------------------------------------------------------------------------------------------------------------
Public Class UC_TextProgressBar_ConvIsActiveItem : Implements IMultiValueConverter
    ''' <summary>
    ''' Returns True when the step lies strictly inside this item's percent range.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim ContentPresenter As ContentPresenter = TryCast(values(0), ContentPresenter)

        Dim iCurrentStep As Integer = 0

        ' Treats an unset binding or a value that doesn't parse as step 0, and any conversion
        ' exception also leaves it at 0.
        Try
            If values(1) Is DependencyProperty.UnsetValue Then
                iCurrentStep = 0
            Else
                Integer.TryParse(CStr(values(1)), iCurrentStep)
            End If
        Catch ex As Exception

        End Try

        Dim ItemsControl As ItemsControl = ItemsControl.ItemsControlFromItemContainer(ContentPresenter)
        If ItemsControl Is Nothing Then Return False

        Dim UCsb As UC_TextProgressBar = TryCast(ItemsControl.TemplatedParent, UC_TextProgressBar)
        Dim iCurrentItem As Integer = ItemsControl.ItemContainerGenerator.IndexFromContainer(ContentPresenter)

        Dim iStartStep As Integer = CInt(iCurrentItem / UCsb.Items.Count * 100)
        Dim iStopStep As Integer = CInt((iCurrentItem + 1) / UCsb.Items.Count * 100)

        ' With 4 items and index 2, the range is 50 to 75, so step 60 gives True and step 50 gives
        ' False because both bounds are excluded.
        Return iStartStep < iCurrentStep And iCurrentStep < iStopStep
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
'--------------------------------------------------------------------------------------------------------------------------------------------------
