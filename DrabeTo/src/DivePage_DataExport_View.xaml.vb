''' <summary>
''' Code-behind adding no members; the paired XAML markup defines this view.
''' </summary>
Public Class DivePage_DataExport_View

End Class
