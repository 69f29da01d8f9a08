''' <summary>
''' One point of an AxSeries. X is a number or a time as an OLE Automation date; Tag is free for
''' the caller.
''' </summary>
Public Class AxPoint

    Public ReadOnly Property X As Double
    Public ReadOnly Property Y As Double
    Public Property Tag As Object

    Public Sub New(ByVal x As Double, ByVal y As Double, Optional ByVal tag As Object = Nothing)
        Me.X = x
        Me.Y = y
        Me.Tag = tag
    End Sub

End Class
