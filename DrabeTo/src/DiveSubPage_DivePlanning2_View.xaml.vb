''' <summary>
''' Bound to x:Class DrabeTo.DiveSubPage_DivePlanning2_View; rename both together.
''' </summary>
Public Class DiveSubPage_DivePlanning2_View

End Class
