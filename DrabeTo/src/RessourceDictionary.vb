Namespace RessourceDictionary
    ''' <summary>
    ''' Texts the dive views reach from XAML ({x:Static}); they read the program's resources.
    ''' </summary>
    Public NotInheritable Class ScreenAndInterfaceResources
        Public Shared ReadOnly Property cmnInformationButtonContent As String
            Get
                Return My.Resources.cmnInformationButtonContent
            End Get
        End Property
    End Class
End Namespace

''' <summary>
''' {local:ImageLoad name}: the image of that name from the program's Images folder; no image
''' when the program carries none of that name.
''' </summary>
Public Class ImageLoad
    Inherits System.Windows.Markup.MarkupExtension

    Public Property Name As String

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Try
            Return New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DrabeTo;component/Images/" & Name))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
