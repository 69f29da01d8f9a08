' Wraps one decompression step for display, either from loose values or from a
' DecoLibrary.DecoStep, which also supplies the gas, the slow-ascent penalty and the total time.
' Values fixed at construction are read-only. ColorBrush and DiveTime can change later, and their
' setters raise PropertyChanged so that bound views refresh. Derived properties format the reached
' time and decide whether the gas and penalty fields are shown.
Imports System.Windows.Media

Public Class DecoStep_ViewModel
    Inherits ObservableObject

#Region "Private Fields"

    Private _ColorBrush As SolidColorBrush

    'DiveTime is not bound to UI to make UI faster
    Private _iDiveTime As Double

#End Region

    ''' <summary>
    ''' This constructor leaves gas at Nothing and the penalty at 0, so ShowGas and
    ''' ShowSlowAscentPenality both return False for steps built this way.
    ''' </summary>
    Public Sub New(name As String, depth As Double, time As Double, reached As DateTime, divetime As Double)
        _stepname = name
        _plannedDepth = depth
        _plannedTime = time
        _reached = reached
        ' Assigned through the property rather than the field, so a change notification is raised
        ' as well.
        Me.DiveTime = divetime
    End Sub

    Public Sub New(dstep As DecoLibrary.DecoStep, divetime As Double)
        _stepname = dstep.Name
        _gas = dstep.Gas
        _plannedDepth = dstep.Depth
        _plannedTime = dstep.Time
        _reached = dstep.Reached
        _SlowAscentPenality = dstep.SlowAscentPenality
        ' PenalizedTime comes from the library step's TotalTime, not its Time, so it can differ
        ' from PlannedTime.
        _PenalizedTime = dstep.TotalTime
        Me.DiveTime = divetime
    End Sub

    Private _stepname As String
    Public ReadOnly Property StepName As String
        Get
            Return _stepname
        End Get
    End Property

    Private _gas As String
    Public ReadOnly Property Gas As String
        Get
            Return _gas
        End Get
    End Property

    Private _plannedDepth As Double
    Public ReadOnly Property PlannedDepth As Double
        Get
            Return _plannedDepth
        End Get
    End Property
    Private _plannedTime As Double
    Public ReadOnly Property PlannedTime As Double
        Get
            Return _plannedTime
        End Get
    End Property

    Private _reached As Date
    Public ReadOnly Property Reached As Date
        Get
            Return _reached
        End Get
    End Property

    Private _SlowAscentPenality As Double
    Public ReadOnly Property SlowAscentPenality As Double
        Get
            Return _SlowAscentPenality
        End Get
    End Property

    Private _PenalizedTime As Double
    Public ReadOnly Property PenalizedTime As Double
        Get
            Return _PenalizedTime
        End Get
    End Property

    Public ReadOnly Property ReachedStr As String
        Get
            ' The text follows the user's TimeFormat setting at the moment it is read.
            Return StringUtilities.TimeTS(Me.Reached, True, My.Settings.TimeFormat)
        End Get
    End Property

    Public ReadOnly Property ShowGas As Boolean
        Get
            ' Gas is hidden when it is empty, whitespace, or equal after lowercasing to a resource
            ' string. Only Gas is lowercased, so the test matches only if the resource text is
            ' itself lowercase.
            If String.IsNullOrWhiteSpace(Me.Gas) OrElse Me.Gas.ToLower = My.Resources.LL_PloBPMHHmS Then Return False Else Return True
        End Get
    End Property

    Public ReadOnly Property ShowSlowAscentPenality As Boolean
        Get
            ' Both NaN and 0 mean there is no penalty to show.
            If Double.IsNaN(Me.SlowAscentPenality) Or Me.SlowAscentPenality = 0 Then Return False
            Return True
        End Get
    End Property

    Public Property ColorBrush As SolidColorBrush
        Get
            Return _ColorBrush
        End Get

        Set(value As SolidColorBrush)
            _ColorBrush = value
            NotifyPropertyChanged(NameOf(Me.ColorBrush))
        End Set
    End Property

    Public Property DiveTime As Double
        Get
            Return _iDiveTime
        End Get

        Set(value As Double)
            _iDiveTime = value
            NotifyPropertyChanged(NameOf(Me.DiveTime))
        End Set
    End Property

End Class
