Imports DataStorageLibrary


''' <summary>
''' Interaction logic for DiveSubPage_Comments_View.xaml
''' </summary>
Partial Public Class DiveSubPage_Comments_View
    Inherits System.Windows.Controls.UserControl
End Class
