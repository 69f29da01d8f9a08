Imports System.Windows.Forms

''' <summary>
''' Shows AxSeries on a Windows Forms chart (System.Windows.Forms.DataVisualization). The series
''' are listed at once; the Chart control is made on first use of Chart, so a failure of the
''' charting framework shows where the chart is drawn.
''' </summary>
Public Class WinChart
    Implements IDisposable

    ''' <summary>
    ''' Never Nothing after the constructor, because a missing template is replaced by a default
    ''' ChartTemplate.
    ''' </summary>
    Private ReadOnly Template As ChartTemplate
    Private ReadOnly UserZoom As Boolean
    ''' <summary>
    ''' Every series added, in the order added. Primary holds the subset that ZoomAuto fits to.
    ''' </summary>
    Private ReadOnly pSeries As New List(Of AxSeries)
    Private ReadOnly Primary As New List(Of AxSeries)
    ''' <summary>
    ''' Maps each series to its chart Series. A key whose value is Nothing marks a series added as
    ''' invisible, and Show skips it. A visible series has no key until Show runs.
    ''' </summary>
    Private ReadOnly Shown As New Dictionary(Of AxSeries, Series)
    Private pChart As Chart
    ''' <summary>
    ''' Only ever increases, so each chart Series gets a name not used before in this chart, even
    ''' after removals: S1, S2, and so on.
    ''' </summary>
    Private Counter As Integer = 0

    ''' <summary>
    ''' userZoom lets the user zoom the time axis by selecting a range with the mouse.
    ''' </summary>
    Public Sub New(ByVal template As ChartTemplate, ByVal userZoom As Boolean)
        Me.Template = If(template, New ChartTemplate())
        Me.UserZoom = userZoom
    End Sub

    Public ReadOnly Property Chart As Chart
        Get
            ' The chart is built on first access. The series added before then are shown here, in
            ' the order they were added.
            If pChart Is Nothing Then
                Dim c As New Chart()
                c.BackColor = Template.BackColor
                Dim area As New ChartArea("Main")
                area.BackColor = Template.BackColor
                For Each ax As Axis In {area.AxisX, area.AxisY}
                    ax.LineColor = Template.ForeColor
                    ax.MajorGrid.LineColor = Template.GridColor
                    ax.LabelStyle.ForeColor = Template.ForeColor
                    ax.LabelStyle.Font = Template.Font
                Next
                If UserZoom Then
                    area.CursorX.IsUserSelectionEnabled = True
                    area.AxisX.ScaleView.Zoomable = True
                End If
                c.ChartAreas.Add(area)
                c.Legends.Add(New Legend("Default") With {.Enabled = Template.ShowLegend})
                ' pChart is assigned before the loop because Show and Fill both work on pChart.
                pChart = c
                For Each s As AxSeries In pSeries
                    Show(s)
                Next
            End If
            Return pChart
        End Get
    End Property

    ''' <summary>
    ''' primary: ZoomAuto fits the axes to the primary series (to all series when none has points).
    ''' visible: the series is drawn; an invisible one is kept for later.
    ''' </summary>
    Public Sub AddSeries(ByVal series As AxSeries, ByVal primary As Boolean, ByVal visible As Boolean)
        ' A series added twice is ignored, so its Changed handler is never attached twice.
        If pSeries.Contains(series) Then Return
        pSeries.Add(series)
        If primary Then Me.Primary.Add(series)
        AddHandler series.Changed, AddressOf Series_Changed
        If Not visible Then Shown(series) = Nothing
        ' Before the chart exists, showing is left to the Chart getter.
        If pChart IsNot Nothing Then Show(series)
    End Sub

    Public Sub RemoveSeries(ByVal series As AxSeries)
        If Not pSeries.Remove(series) Then Return
        Primary.Remove(series)
        RemoveHandler series.Changed, AddressOf Series_Changed
        Dim s As Series = Nothing
        ' s is Nothing for an invisible series, and there is nothing to remove before the chart
        ' exists.
        If Shown.TryGetValue(series, s) AndAlso s IsNot Nothing AndAlso pChart IsNot Nothing Then
            pChart.Series.Remove(s)
        End If
        Shown.Remove(series)
    End Sub

    Private Sub Show(ByVal series As AxSeries)
        ' Show runs once per series, from the Chart getter or from AddSeries. The only entry it
        ' meets is the invisible marker.
        If Shown.ContainsKey(series) AndAlso Shown(series) Is Nothing Then Return
        Counter += 1
        Dim s As New Series("S" & Counter.ToString())
        s.ChartArea = "Main"
        s.LegendText = If(series.Name, String.Empty)
        pChart.Series.Add(s)
        Shown(series) = s
        Fill(series, s)
    End Sub

    ''' <summary>
    ''' Every call reapplies the style and rebuilds all points from scratch, so the work grows with
    ''' the series length. An empty DefaultColor leaves the colour to the chart. A time series sets
    ''' the X label format of the single shared area, which affects every series on it.
    ''' </summary>
    Private Sub Fill(ByVal series As AxSeries, ByVal s As Series)
        s.ChartType = series.ChartType
        s.BorderWidth = series.LineWidth
        s.BorderDashStyle = series.DashStyle
        If Not series.DefaultColor.IsEmpty Then s.Color = series.DefaultColor
        If series.XIsTime Then
            s.XValueType = ChartValueType.DateTime
            pChart.ChartAreas(0).AxisX.LabelStyle.Format = "HH:mm"
        End If
        s.Points.Clear()
        ' Locks the same list AxSeries locks while adding, so points can be read while another
        ' thread adds them.
        SyncLock series.Points
            For Each p As AxPoint In series.Points
                s.Points.AddXY(p.X, p.Y)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Changed is raised on whatever thread changed the series. BeginInvoke hands Fill to the
    ''' chart's thread without blocking that caller. Before the chart exists there is nothing to
    ''' refresh, and the Chart getter fills every series anyway.
    ''' </summary>
    Private Sub Series_Changed(ByVal sender As Object, ByVal e As EventArgs)
        If pChart Is Nothing Then Return
        Dim series As AxSeries = sender
        Dim s As Series = Nothing
        If Not Shown.TryGetValue(series, s) OrElse s Is Nothing Then Return
        If pChart.InvokeRequired Then
            pChart.BeginInvoke(New Action(Sub() Fill(series, s)))
        Else
            Fill(series, s)
        End If
    End Sub

    ''' <summary>
    ''' Fits both axes to the primary series, or to all series when no primary one has points.
    ''' </summary>
    Public Sub ZoomAuto()
        ' Example: primary A has no points and secondary B has 10. The target becomes every
        ' series, so the axes fit B.
        Dim target As New List(Of AxSeries)(Primary.Where(Function(s) s.Points.Count > 0))
        If target.Count = 0 Then target = pSeries
        ZoomTo(target)
    End Sub

    Public Sub ZoomTargetSeries(ByVal series As AxSeries)
        ZoomTo(New List(Of AxSeries) From {series})
    End Sub

    Private Sub ZoomTo(ByVal target As List(Of AxSeries))
        ' Going through Chart builds the chart if it does not exist yet.
        Dim area As ChartArea = Chart.ChartAreas(0)
        ' Resets every level of a zoom the user made, so the limits set below are the ones shown.
        area.AxisX.ScaleView.ZoomReset(0)
        Dim pts As New List(Of AxPoint)
        For Each s As AxSeries In target
            SyncLock s.Points
                pts.AddRange(s.Points)
            End SyncLock
        Next
        If pts.Count = 0 Then
            ' NaN returns each axis to automatic scaling.
            area.AxisX.Minimum = Double.NaN
            area.AxisX.Maximum = Double.NaN
            area.AxisY.Minimum = Double.NaN
            area.AxisY.Maximum = Double.NaN
        Else
            area.AxisX.Minimum = pts.Min(Function(p) p.X)
            area.AxisX.Maximum = pts.Max(Function(p) p.X)
            ' Y is widened to whole numbers. Example: Y values from 2.3 to 7.6 give an axis from 2
            ' to 8.
            area.AxisY.Minimum = Math.Floor(pts.Min(Function(p) p.Y))
            area.AxisY.Maximum = Math.Ceiling(pts.Max(Function(p) p.Y))
            ' A single point, or a flat line, would give a zero range. Example: every Y equal to 5
            ' gives 5 to 6.
            If area.AxisX.Maximum = area.AxisX.Minimum Then area.AxisX.Maximum += 1
            If area.AxisY.Maximum = area.AxisY.Minimum Then area.AxisY.Maximum += 1
        End If
        area.RecalculateAxesScale()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Detaching the handlers stops the series from calling back into this chart after it is
        ' disposed.
        For Each s As AxSeries In pSeries
            RemoveHandler s.Changed, AddressOf Series_Changed
        Next
        pSeries.Clear()
        Primary.Clear()
        Shown.Clear()
        If pChart IsNot Nothing Then
            pChart.Dispose()
            pChart = Nothing
        End If
    End Sub

End Class
