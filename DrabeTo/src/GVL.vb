''' <summary>
''' The planning page's names for the settings (the program's Config) and for the style of its
''' chart (the program's one chart template, AppGlobals.GDIObjects).
''' </summary>
Friend Module GVL
    Friend ReadOnly Property DecoSettings As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

    Friend ReadOnly Property XL_Data As New ChartStyles

    Friend Class ChartStyles
        Friend ReadOnly Property Chart As PlotLibrary.ChartTemplate
            Get
                Return AppGlobals.GDIObjects
            End Get
        End Property
    End Class
End Module
