''' <summary>
''' How a chart fits its axes: DefaultZoom fits every series, FixedZoom keeps the axis limits it
''' was given.
''' </summary>
Public Enum ZoomTypes
    DefaultZoom = 0
    FixedZoom = 1
End Enum
