''' <summary>
''' Class name and DrabeTo namespace must match the x:Class attribute.
''' </summary>
Public Class DiveSubPage_GaSelection_View

End Class
