''' <summary>
''' Code-behind adding no members; the paired XAML markup defines this view.
''' </summary>
Public Class SensorsPage_PositioningDevice_View

End Class
