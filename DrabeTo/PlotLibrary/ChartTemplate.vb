''' <summary>
''' The look a WinChart gives its chart: colours and font. One instance is shared by the charts
''' of a program.
''' </summary>
Public Class ChartTemplate

    Public Property BackColor As Color = Color.White
    Public Property ForeColor As Color = Color.Black
    Public Property GridColor As Color = Color.LightGray
    Public Property Font As New Font(FontFamily.GenericSansSerif, 9.0F)
    Public Property ShowLegend As Boolean = False

End Class
