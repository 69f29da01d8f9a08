''' <summary>
''' Interaction logic for DiveSubPage_DivePlanning_View.xaml
''' </summary>
Partial Public Class DiveSubPage_DivePlanning_View
    Inherits System.Windows.Controls.UserControl

End Class
