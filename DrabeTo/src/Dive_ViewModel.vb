Imports System.Collections.ObjectModel
Imports System.Windows.Input

''' <summary>
''' View model of one dive: the dive, whether it follows a planning, and the windows that edit its
''' planning and its comments.
''' </summary>
Public Class Dive_ViewModel
    Inherits ObservableObject

    Private ReadOnly _dive As AxDive
    Public ReadOnly Property Dive As AxDive
        Get
            Return _dive
        End Get
    End Property

    ''' <summary>
    ''' A dive is planned while its outline holds a planning; an unplanned dive keeps none.
    ''' </summary>
    Public ReadOnly Property PlannedDive As Boolean
        Get
            Return Dive.Outline.Planning IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property EditPlanningCommand As ICommand = New SimpleCommand(Sub() EditPlanning())
    Public ReadOnly Property EditCommentsCommand As ICommand = New SimpleCommand(Sub() EditComments())

    Public Sub New(d As AxDive)
        _dive = d
    End Sub

    Friend Sub UpdateSummaryWindow()
        NotifyPropertyChanged(NameOf(Dive))
        NotifyPropertyChanged(NameOf(PlannedDive))
    End Sub

    ''' <summary>
    ''' The planning of a started dive opens locked.
    ''' </summary>
    Private Sub EditPlanning()
        Dim wnd As New WndDiveEdit_View(New DiveSubPage_DivePlanning_ViewModel(Me, Dive.Outline.DiveIsStarted))
        wnd.ShowDialog()
    End Sub

    Private Sub EditComments()
        Dim wnd As New WndLogComments_View(New WndLogComments_ViewModel(Dive))
        wnd.ShowDialog()
    End Sub
End Class

''' <summary>
''' A running dive: the readings of its depthmeter reach the dive's live measurements and move it
''' through its stages by its own alarms, and the readouts blank when the readings stop.
''' </summary>
Public Class Dive_Active_ViewModel
    Inherits Dive_ViewModel
    Implements IDisposable

    Private WithEvents _timeout As New System.Timers.Timer(1000)

    Private _depthmeter As SensorsLibrary.IDepthmeter
    Public Property Depthmeter As SensorsLibrary.IDepthmeter
        Get
            Return _depthmeter
        End Get
        Set(value As SensorsLibrary.IDepthmeter)
            If _depthmeter IsNot Nothing Then RemoveHandler _depthmeter.NewReading, AddressOf Depthmeter_NewReading
            _depthmeter = value
            If _depthmeter IsNot Nothing Then AddHandler _depthmeter.NewReading, AddressOf Depthmeter_NewReading
            NotifyPropertyChanged(NameOf(Depthmeter))
        End Set
    End Property

    Public ReadOnly Property Alarms As DiveAlarms

    Public Sub New(d As AxDive)
        MyBase.New(d)
        Alarms = New DiveAlarms(True, d.Outline.DecoTableManager.FamilyDetail.DepthUnit, d.Outline)
        _timeout.Start()
    End Sub

    Private Sub Depthmeter_NewReading(sender As Object, e As EventArgs)
        Dive.LiveMeasurements.Add(_depthmeter, _depthmeter.Pressure)
        Alarms.NewReading(Dive.LiveMeasurements.DifferencialPressure, _depthmeter.ReadingTimeStamp)
    End Sub

    Private Sub Timeout_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _timeout.Elapsed
        Dive.LiveMeasurements.CheckTimeout()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timeout.Dispose()
        Depthmeter = Nothing
    End Sub
End Class

''' <summary>
''' The dives running on this system.
''' </summary>
Public Class ActiveDivesManager
    Inherits ObservableObject

    Public ReadOnly Property ActiveDives As New ObservableCollection(Of Dive_Active_ViewModel)

    Private _lastPlanning As DecoLibrary.Planning
    ''' <summary>
    ''' The planning last applied to a dive, kept as a copy without that dive's start time, so that
    ''' a new dive taking it starts unstarted.
    ''' </summary>
    Friend Property LastPlanning As DecoLibrary.Planning
        Get
            Return _lastPlanning
        End Get
        Set(value As DecoLibrary.Planning)
            _lastPlanning = New DecoLibrary.PlanningTemplate(value, Nothing, Nothing) With {.StartTime = Nothing}
        End Set
    End Property

    Friend Function NewDive(d As AxDive) As Dive_Active_ViewModel
        Dim vm As New Dive_Active_ViewModel(d)
        ActiveDives.Add(vm)
        Return vm
    End Function

    Friend Sub Remove(vm As Dive_Active_ViewModel)
        vm.Dispose()
        ActiveDives.Remove(vm)
    End Sub
End Class
