''' <summary>
''' Code-behind adding no members; the paired XAML markup defines this view.
''' </summary>
Public Class DiveUC_ProjectDescription_View
End Class
