''' <summary>
''' Code-behind with no members of its own; the XAML supplies the layout.
''' </summary>
Public Class DiveSubPage_Templates_View

End Class
