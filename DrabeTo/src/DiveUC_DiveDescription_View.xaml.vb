''' <summary>
''' Code-behind with no members of its own; the XAML supplies the layout.
''' </summary>
Public Class DiveUC_DiveDescription_View

End Class
