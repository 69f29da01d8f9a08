''' <summary>
''' One table row as planned: its stops, no-decompression limit and repetitive group.
''' TableDepthVal and TableBottomTimeVal are NaN without a table and infinite outside it.
''' </summary>
Public Class DecoSchedule
    Public Property Name As String
    Public ReadOnly Property Steps As New List(Of DecoStep)
    Public Property SurfaceDecompression As Boolean
    Public Property NoDLimit As Double
    Public Property RepetitionGroup As String = ""
    Public Property TableDepthVal As Double = Double.NaN
    Public Property TableBottomTimeVal As Double = Double.NaN

    ''' <summary>
    ''' True when the row has stops, or when no row could be found.
    ''' </summary>
    Public ReadOnly Property Decompression As Boolean
        Get
            Return Steps.Any(Function(s) s.Name.ToLower.Contains(DecoStep.Value(DecoStep.Keywords.STN_STOP))) OrElse Double.IsInfinity(TableDepthVal) OrElse Double.IsInfinity(TableBottomTimeVal)
        End Get
    End Property
    Public ReadOnly Property TableDepth As Double
        Get
            Return TableDepthVal
        End Get
    End Property
    Public ReadOnly Property TableBottomTime As Double
        Get
            Return TableBottomTimeVal
        End Get
    End Property

    Friend Shared Function NoTable() As DecoSchedule
        Return New DecoSchedule With {.Name = Strings.Schedule_NoTable}
    End Function
End Class

''' <summary>
''' One line of a schedule: the ascent to the first stop or a stop. TotalTime adds the slow-ascent
''' penalty to the planned time.
''' </summary>
Public Class DecoStep
    Public Enum Keywords
        STN_WORK_AS
        STN_WORK_DEC
        STN_STOP
    End Enum

    Public Property Name As String
    Public Property Gas As String
    Public Property Depth As Double
    Public Property Time As Double
    Public Property SlowAscentPenality As Double
    Public Property Reached As Date
    Public Property Left As Date
    Public Property SurfaceDecompression As Boolean

    Public ReadOnly Property TotalTime As Double
        Get
            Return Time + SlowAscentPenality
        End Get
    End Property

    ''' <summary>
    ''' The lower-case marker that step names of each kind contain.
    ''' </summary>
    Public Shared Function Value(k As Keywords) As String
        Select Case k
            Case Keywords.STN_WORK_AS : Return Strings.Dive_Step_Ascent.ToLower
            Case Keywords.STN_WORK_DEC : Return Strings.Dive_Step_Decompression.ToLower
            Case Else : Return Strings.Dive_Step_Stop.ToLower
        End Select
    End Function
End Class

''' <summary>
''' One level of a dive (the first level is one too); times in minutes. The travel time to the next
''' level is kept on this one. Changing Depth or TargetTime raises Changed, and the planning
''' recomputes.
''' </summary>
Public Class MultiLevel
    Inherits ObservableObject

    Public Event Changed As EventHandler

    Public Property Name As String

    Private _depth As Double
    Public Property Depth As Double
        Get
            Return _depth
        End Get
        Set(value As Double)
            If _depth = value Then Return
            _depth = value
            NotifyPropertyChanged(NameOf(Depth))
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Private _targetTime As Double
    ''' <summary>
    ''' The time planned at this level; for the first level the bottom time including the descent.
    ''' </summary>
    Public Property TargetTime As Double
        Get
            Return _targetTime
        End Get
        Set(value As Double)
            If _targetTime = value Then Return
            _targetTime = value
            NotifyPropertyChanged(NameOf(TargetTime))
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property WorkTime As Double
    Public Property DescentTime As Double
    Public Property MoveToNextTime As Double
    Public Property PartialPressureOxygen As Double
    Public Property EquivalentAirDepth As Double
    Public Property RepetitionGroup As String = ""
    Public Property Reached As Date
    Public Property Left As Date

    Friend Sub Refresh()
        NotifyPropertyChanged(String.Empty)
    End Sub
End Class
