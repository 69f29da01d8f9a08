''' <summary>
''' Interaction logic for OptionSubPage_Planning_View.xaml
''' </summary>
Partial Public Class OptionSubPage_Planning_View
    Inherits AxPage
End Class
