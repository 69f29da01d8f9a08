''' <summary>
''' Interaction logic for ExternalVidMenu_View.xaml
''' </summary>
Partial Public Class ExternalVidMenu_View
    Inherits AxMenu

End Class
