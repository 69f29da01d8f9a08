Imports System.Windows.Media

''' <summary>
''' Settings the program pushes into the library: the theme colours of the series and the factors
''' of every bar to depth conversion.
''' </summary>
Public Module Core
    ''' <summary>
    ''' The depth of the surface. The built-in default planning starts here, so it plans nothing
    ''' until a depth is entered.
    ''' </summary>
    Public Const SurfaceStop As Double = 0

    ' The colours are kept as System.Drawing colours, which the series take.
    Friend ComplementaryColor As System.Drawing.Color = System.Drawing.Color.Orange
    Friend ColorA1 As System.Drawing.Color = System.Drawing.Color.SteelBlue
    Friend ColorA2 As System.Drawing.Color = System.Drawing.Color.DarkBlue
    Friend ColorB1 As System.Drawing.Color = System.Drawing.Color.LightGreen
    Friend ColorB2 As System.Drawing.Color = System.Drawing.Color.DarkGreen
    Friend ColorC1 As System.Drawing.Color = System.Drawing.Color.Gray

    Public Property ComplementaryMediaColor As Color
        Get
            Return MediaColor(ComplementaryColor)
        End Get
        Set(value As Color)
            ComplementaryColor = DrawingColor(value)
        End Set
    End Property
    Public Property MclrA1 As Color
        Get
            Return MediaColor(ColorA1)
        End Get
        Set(value As Color)
            ColorA1 = DrawingColor(value)
        End Set
    End Property
    Public Property MclrA2 As Color
        Get
            Return MediaColor(ColorA2)
        End Get
        Set(value As Color)
            ColorA2 = DrawingColor(value)
        End Set
    End Property
    Public Property MclrB1 As Color
        Get
            Return MediaColor(ColorB1)
        End Get
        Set(value As Color)
            ColorB1 = DrawingColor(value)
        End Set
    End Property
    Public Property MclrB2 As Color
        Get
            Return MediaColor(ColorB2)
        End Get
        Set(value As Color)
            ColorB2 = DrawingColor(value)
        End Set
    End Property
    Public Property MclrC1 As Color
        Get
            Return MediaColor(ColorC1)
        End Get
        Set(value As Color)
            ColorC1 = DrawingColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Metres of sea water per bar.
    ''' </summary>
    Public Property BarToMSWConverter As Double = 10
    ''' <summary>
    ''' Feet of sea water per bar.
    ''' </summary>
    Public Property BarToFSWConverter As Double = 32.6336

    Private Function DrawingColor(c As Color) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(c.A, c.R, c.G, c.B)
    End Function
    Private Function MediaColor(c As System.Drawing.Color) As Color
        Return Color.FromArgb(c.A, c.R, c.G, c.B)
    End Function
End Module
