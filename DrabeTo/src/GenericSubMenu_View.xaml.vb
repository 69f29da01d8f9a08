''' <summary>
''' Code-behind with no members of its own; the XAML supplies the layout.
''' </summary>
Public Class GenericSubMenu_View

End Class
