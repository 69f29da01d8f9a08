''' <summary>
''' Code-behind adding no members; the paired XAML markup defines this view.
''' </summary>
Public Class PresetSubPage_GaSelection_View

End Class
