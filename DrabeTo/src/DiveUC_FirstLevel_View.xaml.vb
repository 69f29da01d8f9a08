' User control that holds a text defaulting to a locked-state resource string and has a button
' that toggles an information panel, swapping its caption.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class DiveUC_FirstLevel_View
    Inherits UserControl



    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The default comes from the cmnLocked resource, so the text has a value before anything is
    ''' bound.
    ''' </summary>
    Public Shared TextProperty As DependencyProperty = DependencyProperty.Register(My.Resources.cmnText, GetType(String), GetType(DiveUC_FirstLevel_View), New PropertyMetadata(My.Resources.cmnLocked))
    Public Property Text() As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Sub BtnInfo_Click(sender As Object, e As RoutedEventArgs)
        ' The button caption serves as the toggle state. Any other content, including the initial
        ' one, makes the click reset it and collapse the panel.
        If BtnInfo.Content = My.Resources.cmnInformationButtonContent Then
            BtnInfo.Content = My.Resources.cmnInformationButtonContentNext
            BrdrLevelInfo.Visibility = Visibility.Visible
        Else
            BtnInfo.Content = My.Resources.cmnInformationButtonContent
            BrdrLevelInfo.Visibility = Visibility.Collapsed
        End If
    End Sub
End Class
