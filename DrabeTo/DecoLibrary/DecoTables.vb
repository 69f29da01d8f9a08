''' <summary>
''' One table read from a family's table file (Tables/*.csv, see README): rows by depth and bottom
''' time, the surface-interval credit of each group and the residual time of each group by depth.
''' </summary>
Friend Class DecoTable
    Friend Class Row
        Friend Time As Double
        Friend Group As String
        Friend Stops As New List(Of Tuple(Of Double, Double))
    End Class

    Friend Name As String
    Friend Archived As Boolean
    Friend ReadOnly Rows As New SortedDictionary(Of Double, List(Of Row))
    Friend ReadOnly Intervals As New Dictionary(Of String, List(Of Double))
    Friend ReadOnly Residuals As New SortedDictionary(Of Double, List(Of Double))

    Friend ReadOnly Property Depths As List(Of Double)
        Get
            Return Rows.Keys.ToList
        End Get
    End Property

    Friend Function Times(depth As Double) As List(Of Double)
        If Not Rows.ContainsKey(depth) Then Return New List(Of Double)
        Return Rows(depth).Select(Function(r) r.Time).ToList
    End Function

    ''' <summary>
    ''' The first table depth at or below depth (Nothing past the last one).
    ''' </summary>
    Friend Function RoundDepth(depth As Double) As Double?
        For Each d In Rows.Keys
            If d >= depth - 0.000001 Then Return d
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The schedule for a depth and bottom time, both rounded up to the next row; increments moves
    ''' that many rows further to longer bottom times. Past the last depth or time the schedule is
    ''' the "outside the table" one, with an infinite depth or bottom time.
    ''' </summary>
    Friend Function Lookup(depth As Double, bottomtime As Double, increments As Integer, gas As String, ascentSpeed As Double) As DecoSchedule
        Dim td = RoundDepth(depth)
        If Not td.HasValue Then
            Return New DecoSchedule With {.Name = Strings.Schedule_OutsideTable, .TableDepthVal = Double.PositiveInfinity, .TableBottomTimeVal = Double.PositiveInfinity}
        End If
        Dim rowsAt = Rows(td.Value)
        Dim nodl As Double = 0
        For Each r In rowsAt
            If r.Stops.Count = 0 Then nodl = r.Time
        Next
        Dim i As Integer = rowsAt.FindIndex(Function(r) r.Time >= bottomtime - 0.000001)
        If i >= 0 Then i += Math.Max(0, increments)
        If i < 0 OrElse i >= rowsAt.Count Then
            Return New DecoSchedule With {.Name = Strings.Schedule_OutsideTable, .TableDepthVal = td.Value, .TableBottomTimeVal = Double.PositiveInfinity, .NoDLimit = nodl}
        End If
        Return Schedule(td.Value, rowsAt(i), nodl, gas, ascentSpeed)
    End Function

    Friend Function Schedule(depth As Double, r As Row, nodl As Double, gas As String, ascentSpeed As Double) As DecoSchedule
        Dim s As New DecoSchedule With {.Name = String.Format(CultureInfo.InvariantCulture, "{0}/{1}", depth, r.Time),
            .TableDepthVal = depth, .TableBottomTimeVal = r.Time, .NoDLimit = nodl, .RepetitionGroup = r.Group}
        If r.Stops.Count > 0 Then
            Dim first As Double = r.Stops(0).Item1
            s.Steps.Add(New DecoStep With {.Name = Strings.Dive_Step_Ascent, .Gas = gas, .Depth = first, .Time = (depth - first) / ascentSpeed})
            For Each st In r.Stops
                s.Steps.Add(New DecoStep With {.Name = Strings.Dive_Step_Stop & " " & st.Item1.ToString(CultureInfo.InvariantCulture), .Gas = gas, .Depth = st.Item1, .Time = st.Item2})
            Next
        End If
        Return s
    End Function

    ''' <summary>
    ''' The group a diver of group g is in after a surface interval (minutes); "" once it has gone.
    ''' </summary>
    Friend Function AdjustGroup(g As String, interval As Double) As String
        If g Is Nothing OrElse Not Intervals.ContainsKey(g) Then Return ""
        Dim limits = Intervals(g)
        Dim idx As Integer = AscW(g) - AscW("A"c)
        For Each lim In limits
            If interval < lim Then Return ChrW(AscW("A"c) + idx)
            idx -= 1
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The residual time of group g at the depth rounded up to the next row; infinite where the
    ''' table has none.
    ''' </summary>
    Friend Function Residual(g As String, depth As Double) As Double
        If String.IsNullOrEmpty(g) Then Return 0
        Dim idx As Integer = AscW(g) - AscW("A"c)
        For Each d In Residuals.Keys
            If d >= depth - 0.000001 Then
                Dim l = Residuals(d)
                If idx >= 0 AndAlso idx < l.Count Then Return l(idx)
                Exit For
            End If
        Next
        Return Double.PositiveInfinity
    End Function
End Class

''' <summary>
''' The speeds (depth units per minute) and the native unit of a family.
''' </summary>
Public Class FamilyDetail
    Public Property DepthUnit As DepthUnit
    Public Property DescentSpeed As Double
    Public Property WaterAscentSpeed As Double
    Public ReadOnly Property DepthUnitStr As String
        Get
            Return DecoStringUtilities.GetDepthUnitStr(DepthUnit)
        End Get
    End Property
End Class

''' <summary>
''' The tables of a family as read from its embedded file Tables/&lt;family&gt;.csv. A family without a
''' file has no table; its unit is the unit the program sets as default.
''' </summary>
Friend Class FamilyTables
    Friend HasUnit As Boolean
    Friend Unit As DepthUnit
    Friend DescentSpeed As Double
    Friend AscentSpeed As Double
    Friend ReadOnly Tables As New List(Of DecoTable)

    Private Shared ReadOnly Loaded As New Dictionary(Of TableFamily, FamilyTables)

    Friend Shared Function [Get](f As TableFamily) As FamilyTables
        SyncLock Loaded
            If Not Loaded.ContainsKey(f) Then Loaded(f) = Read(f)
            Return Loaded(f)
        End SyncLock
    End Function

    Private Shared Function Read(f As TableFamily) As FamilyTables
        Dim ft As New FamilyTables
        Dim asm = GetType(FamilyTables).Assembly
        Dim res = asm.GetManifestResourceNames.FirstOrDefault(Function(n) n.EndsWith("." & f.ToString & ".csv", StringComparison.OrdinalIgnoreCase))
        If res Is Nothing Then Return ft
        Using sr As New IO.StreamReader(asm.GetManifestResourceStream(res))
            Do
                Dim line = sr.ReadLine
                If line Is Nothing Then Exit Do
                If line.Trim.Length = 0 OrElse line.StartsWith("#") Then Continue Do
                Dim p = line.Split(","c)
                Select Case p(0)
                    Case "family"
                        ft.HasUnit = True
                        ft.Unit = CType([Enum].Parse(GetType(DepthUnit), p(1)), DepthUnit)
                        ft.DescentSpeed = Num(p(2))
                        ft.AscentSpeed = Num(p(3))
                    Case "table"
                        ft.Tables.Add(New DecoTable With {.Name = p(1), .Archived = p(2) = "1"})
                    Case "row"
                        Dim t = ft.Tables.First(Function(x) x.Name = p(1))
                        Dim r As New DecoTable.Row With {.Time = Num(p(3)), .Group = p(4)}
                        For Each st In p(5).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            Dim dt = st.Split("/"c)
                            r.Stops.Add(Tuple.Create(Num(dt(0)), Num(dt(1))))
                        Next
                        Dim d = Num(p(2))
                        If Not t.Rows.ContainsKey(d) Then t.Rows(d) = New List(Of DecoTable.Row)
                        t.Rows(d).Add(r)
                    Case "interval"
                        For Each t In ft.Tables
                            t.Intervals(p(1)) = p.Skip(2).Select(Function(x) Num(x)).ToList
                        Next
                    Case "residual"
                        For Each t In ft.Tables
                            t.Residuals(Num(p(1))) = p.Skip(2).Select(Function(x) If(x = "-", Double.PositiveInfinity, Num(x))).ToList
                        Next
                End Select
            Loop
        End Using
        Return ft
    End Function

    Private Shared Function Num(s As String) As Double
        Return Double.Parse(s, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>
''' The family and table a planning or a dive uses. Changing the family selects its first table
''' (or Strings.Table_Entirely when it has none) and raises TableChanged.
''' </summary>
Public Class DecoTableManager
    Inherits ObservableObject

    Public Event TableChanged As EventHandler

    Private _family As TableFamily = TableFamily.USN
    Private _tables As FamilyTables
    Private _selected As String

    Public Sub New(f As TableFamily, unit As DepthUnit)
        _unit = unit
        SetFamily(f)
    End Sub

    Public Property Family As TableFamily
        Get
            Return _family
        End Get
        Set(value As TableFamily)
            If value = _family Then Return
            SetFamily(value)
            Changed()
        End Set
    End Property

    Private Sub SetFamily(f As TableFamily)
        _family = f
        _tables = FamilyTables.Get(f)
        _selected = If(_tables.Tables.Count > 0, _tables.Tables(0).Name, Strings.Table_Entirely)
    End Sub

    ''' <summary>
    ''' The table names of the family; empty when it has none.
    ''' </summary>
    Public ReadOnly Property Tables As List(Of String)
        Get
            Return _tables.Tables.Select(Function(t) t.Name).ToList
        End Get
    End Property

    ''' <summary>
    ''' A name that is not a table of the family is ignored.
    ''' </summary>
    Public Property SelectedTable As String
        Get
            Return _selected
        End Get
        Set(value As String)
            If value = _selected OrElse Not Tables.Contains(value) Then Return
            _selected = value
            Changed()
        End Set
    End Property

    Friend ReadOnly Property Table As DecoTable
        Get
            Return _tables.Tables.FirstOrDefault(Function(t) t.Name = _selected)
        End Get
    End Property

    Private _unit As DepthUnit
    ''' <summary>
    ''' The unit of the families whose tables fix none.
    ''' </summary>
    Public Property UnitIfUnspecified As DepthUnit
        Get
            Return _unit
        End Get
        Set(value As DepthUnit)
            If value = _unit Then Return
            _unit = value
            If Not _tables.HasUnit Then Changed()
        End Set
    End Property

    ''' <summary>
    ''' The family's unit and speeds: those of its table file, else 60/30 fsw or 18/9 msw a minute
    ''' in the unit set for families without one.
    ''' </summary>
    Public ReadOnly Property FamilyDetail As FamilyDetail
        Get
            If _tables.HasUnit Then
                Return New FamilyDetail With {.DepthUnit = _tables.Unit, .DescentSpeed = _tables.DescentSpeed, .WaterAscentSpeed = _tables.AscentSpeed}
            End If
            If _unit = DepthUnit.MSW Then Return New FamilyDetail With {.DepthUnit = DepthUnit.MSW, .DescentSpeed = 18, .WaterAscentSpeed = 9}
            Return New FamilyDetail With {.DepthUnit = DepthUnit.FSW, .DescentSpeed = 60, .WaterAscentSpeed = 30}
        End Get
    End Property

    Private Sub Changed()
        NotifyPropertyChanged(String.Empty)
        RaiseEvent TableChanged(Me, EventArgs.Empty)
    End Sub
End Class
