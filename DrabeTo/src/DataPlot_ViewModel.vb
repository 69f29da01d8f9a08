Imports System.Collections.ObjectModel
Imports SensorsLibrary

''' <summary>
''' The live data chart: the saved chart setup (a DataPlot from the data plots file), one
''' DataPlotObject_ViewModel per channel of every sensor in the program, and the chart showing
''' the logged channels with the depth of the dive.
''' </summary>
Public Class DataPlot_ViewModel
    Inherits ObservableObject

    Private ReadOnly _store As IData_DataPlots
    Private ReadOnly _depth As PlotLibrary.AxSeries

    Public ReadOnly Property Plot As DataPlot
    Public ReadOnly Property Chart As New PlotLibrary.WinChart(AppGlobals.GDIObjects, True)
    Public ReadOnly Property Objects As New ObservableCollection(Of DataPlotObject_ViewModel)

    ''' <summary>
    ''' depthSeries is the live depth of the dive (LiveMeasurements.ActiveSeries); Nothing when no
    ''' dive is running.
    ''' </summary>
    Public Sub New(store As IData_DataPlots, depthSeries As PlotLibrary.AxSeries)
        _store = store
        _depth = depthSeries
        DDM3.Invoke = Sub(a) System.Windows.Application.Current.Dispatcher.BeginInvoke(a)
        Plot = store.GetAll().FirstOrDefault()
        If Plot Is Nothing Then Plot = New DataPlot With {.ID = Guid.NewGuid.ToString}
        For Each o As DataPlot.DataObject In Plot.Objects
            Objects.Add(New DataPlotObject_ViewModel(Me, o))
            If o.Log Then Chart.AddSeries(o.Series, True, True)
        Next
        For Each sen As ISensor In SM_Depthmeters
            AddChannels(sen, 2)
        Next
        For Each sen As ISensor In SM_GasAnalyzers
            AddChannels(sen, 4)
        Next
        For Each sen As ISensor In SM_ThicknessGauges
            AddChannels(sen, 3)
        Next
        For Each sen As IModbus In SM_Modbus
            AddChannels(sen, sen.Parameters.Where(Function(p) DataPlot.IsModbusChannel(p)).Count)
        Next
        UpdateDepthSeries()
    End Sub

    Private Sub AddChannels(sen As ISensor, count As Integer)
        For i As Integer = 1 To count
            If Not Plot.Objects.Any(Function(o) o.Sensor Is sen AndAlso o.Channel = i) Then
                Objects.Add(New DataPlotObject_ViewModel(Me, New DataPlot.DataObject(sen, CByte(i))))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The depth of the dive is shown beside the logged channels, and only while one is logged.
    ''' </summary>
    Friend Sub UpdateDepthSeries()
        If _depth IsNot Nothing Then
            If Plot.Objects.Count > 0 Then
                Chart.AddSeries(_depth, False, True)
            Else
                Chart.RemoveSeries(_depth)
            End If
        End If
        Chart.ZoomAuto()
    End Sub

    ''' <summary>
    ''' Keeps the chart setup in the data plots file.
    ''' </summary>
    Friend Sub Save()
        If Not _store.Update(Plot) Then _store.Add(Plot)
    End Sub

    ''' <summary>
    ''' When the chart settings window closes: the setup is saved, the channels stop reading and
    ''' the chart is released.
    ''' </summary>
    Friend Sub Close()
        Save()
        Plot.StopsAndResets()
        Chart.Dispose()
    End Sub

End Class
