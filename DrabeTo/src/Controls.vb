Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

''' <summary>
''' Toggle button of the dashboards: an image above a text, in ButtonColor, in ClickBrushColor
''' while checked (its look is in RessourceDictionary/AppStyles.xaml).
''' </summary>
Public Class CC_ImageTextToggleButton
    Inherits ToggleButton

    Public Shared ReadOnly ButtonColorProperty As DependencyProperty = DependencyProperty.Register(NameOf(ButtonColor), GetType(Brush), GetType(CC_ImageTextToggleButton), New PropertyMetadata(Brushes.Gray))
    Public Shared ReadOnly ClickBrushColorProperty As DependencyProperty = DependencyProperty.Register(NameOf(ClickBrushColor), GetType(Brush), GetType(CC_ImageTextToggleButton), New PropertyMetadata(Brushes.DarkGray))
    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register(NameOf(Image), GetType(ImageSource), GetType(CC_ImageTextToggleButton), New PropertyMetadata(Nothing))
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register(NameOf(Text), GetType(String), GetType(CC_ImageTextToggleButton), New PropertyMetadata(Nothing))

    Public Property ButtonColor As Brush
        Get
            Return CType(GetValue(ButtonColorProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(ButtonColorProperty, value)
        End Set
    End Property

    Public Property ClickBrushColor As Brush
        Get
            Return CType(GetValue(ClickBrushColorProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(ClickBrushColorProperty, value)
        End Set
    End Property

    Public Property Image As ImageSource
        Get
            Return CType(GetValue(ImageProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(ImageProperty, value)
        End Set
    End Property

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

End Class

''' <summary>
''' Panel of the water preparation popup of the dashboards (look in AppStyles.xaml).
''' </summary>
Public Class CC_SurfaceDecoWater
    Inherits Control
End Class

''' <summary>
''' Panel of the chamber and bell preparation popups of the dashboards (look in AppStyles.xaml;
''' the bell popups take ScreenAndInterfaceDataTemplate.GazBellPresure).
''' </summary>
Public Class CC_GazChamberPresure
    Inherits Control
End Class

''' <summary>
''' Text box of the dialogs (Wnd_NewIP): selects its text when it gets the focus.
''' </summary>
Public Class UC_Textbox
    Inherits TextBox

    Protected Overrides Sub OnGotKeyboardFocus(e As Input.KeyboardFocusChangedEventArgs)
        MyBase.OnGotKeyboardFocus(e)
        SelectAll()
    End Sub

End Class

Namespace RessourceDictionary

    ''' <summary>
    ''' Templates the dashboards reach from XAML ({x:Static}).
    ''' </summary>
    Public NotInheritable Class ScreenAndInterfaceDataTemplate

        ''' <summary>
        ''' Look of a bell's preparation popup: the chamber panel with the bell's colour.
        ''' </summary>
        Public Shared ReadOnly Property GazBellPresure As ControlTemplate = CreateBellTemplate()

        Private Shared Function CreateBellTemplate() As ControlTemplate
            Dim t As New ControlTemplate(GetType(CC_GazChamberPresure))
            Dim frame As New FrameworkElementFactory(GetType(Border))
            frame.SetValue(Border.BackgroundProperty, New SolidColorBrush(Color.FromRgb(&H1E, &H3A, &H5F)))
            frame.SetValue(Border.BorderBrushProperty, Brushes.White)
            frame.SetValue(Border.BorderThicknessProperty, New Thickness(1))
            frame.SetValue(Border.CornerRadiusProperty, New CornerRadius(4))
            t.VisualTree = frame
            Return t
        End Function

    End Class

End Namespace
