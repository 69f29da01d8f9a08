''' <summary>
''' Code-behind with no members of its own; the XAML supplies the layout.
''' </summary>
Public Class SensorsPage_ThicknessGauges_View

End Class
