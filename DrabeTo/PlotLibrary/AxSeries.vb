''' <summary>
''' A series of points with its drawing style. The points are kept here, so a series can be
''' filled before and without any chart; each WinChart showing it follows Changed.
''' </summary>
Public Class AxSeries

    Public ReadOnly Property XIsTime As Boolean
    Public Property Name As String
    Public Property LineWidth As Integer
    Public Property ChartType As SeriesChartType
    Public Property DashStyle As ChartDashStyle
    Public Property DefaultColor As Color
        Get
            Return pDefaultColor
        End Get
        Set(value As Color)
            pDefaultColor = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property
    Private pDefaultColor As Color

    ''' <summary>
    ''' The points in the order added. Lock on the list to read it while another thread adds.
    ''' </summary>
    Public ReadOnly Property Points As New List(Of AxPoint)

    Public Event Changed As EventHandler

    Public Sub New(ByVal xIsTime As Boolean, ByVal name As String, ByVal lineWidth As Integer, ByVal chartType As SeriesChartType, Optional ByVal dashStyle As ChartDashStyle = ChartDashStyle.Solid, Optional ByVal defaultColor As Color = Nothing)
        Me.XIsTime = xIsTime
        Me.Name = name
        Me.LineWidth = lineWidth
        Me.ChartType = chartType
        Me.DashStyle = dashStyle
        pDefaultColor = defaultColor
    End Sub

    Public Sub AddPoint(ByVal point As AxPoint)
        SyncLock Points
            Points.Add(point)
        End SyncLock
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Public Sub AddPoint(ByVal x As Double, ByVal y As Double)
        AddPoint(New AxPoint(x, y))
    End Sub

    Public Sub AddPoints(ByVal newPoints As IEnumerable(Of AxPoint))
        SyncLock Points
            Points.AddRange(newPoints)
        End SyncLock
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Public Sub Clear()
        SyncLock Points
            Points.Clear()
        End SyncLock
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Keeps only the points of the last minutes before the newest point (X as OLE Automation
    ''' date).
    ''' </summary>
    Public Sub Clear_KeepLastMinutes(ByVal minutes As Integer)
        SyncLock Points
            If Points.Count = 0 Then Return
            Dim limit As Double = Points(Points.Count - 1).X - minutes / 1440.0
            Points.RemoveAll(Function(p) p.X < limit)
        End SyncLock
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

End Class
