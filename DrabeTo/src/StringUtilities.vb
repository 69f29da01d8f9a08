' Shared text helpers that turn dates, times, durations, minute counts, doubles, person names and
' temperature units into display strings, and that parse dates and doubles back. The formatters
' first handle sentinel inputs such as Date.MinValue, NaN and infinity with fixed results, and
' only then apply a pattern. The parsers return a fallback value (Now or NaN) instead of throwing.
' DateTimeTS combines DateTS and TimeTS, and FileNameDateTime builds on FileNameDate. The nested
' comparer hands string ordering to the Windows shell's logical comparison.
Imports System.Globalization
Imports System.Runtime.InteropServices

Public Class StringUtilities

#Region "Date"
    ''' <summary>
    ''' A new list is built on every read, so a caller can change the returned list without
    ''' affecting later reads.
    ''' </summary>
    Public Shared ReadOnly Property DateFormats As List(Of String)
        Get
            Return New List(Of String) From {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
        End Get
    End Property

    ''' <summary>
    ''' The branches are tested in order and the first match wins: Date.MinValue gives an empty
    ''' result whatever the format, an empty format uses a fixed pattern, and two substring tests
    ''' map onto fixed patterns before the format itself is used as the pattern.
    ''' </summary>
    Public Shared Function DateTS(ByVal d As Date, ByVal format As String) As String
        Dim result As String
        If d = Date.MinValue Then
            result = String.Empty
        ElseIf format = String.Empty Then
            result = d.ToString("")
        ElseIf format.Contains("") Then
            result = d.ToString("")
        ElseIf format.Contains("") Then
            result = d.ToString("")
        Else
            ' No culture is passed here, so this branch formats with the current culture, unlike
            ' TimeTS, which always uses the invariant culture.
            result = d.ToString(format)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Never throws: blank input, an empty format and a failed parse all return Now, so a caller
    ''' cannot tell a failed parse from the current time.
    ''' </summary>
    Public Shared Function DateFS(ByVal str As String, ByVal format As String) As Date
        Dim result As Date
        If String.IsNullOrWhiteSpace(str) Then
            result = Now
        ElseIf format = String.Empty Then
            result = Now
        Else
            Dim culture As CultureInfo = CultureInfo.InvariantCulture
            Dim parseformat As String
            ' These are the same two substring tests, in the same order, as in DateTS, so each
            ' format setting selects the parse pattern that corresponds to its DateTS branch.
            If format.Contains("") Then
                parseformat = ""
            ElseIf format.Contains("") Then
                parseformat = ""
            Else
                parseformat = format
            End If
            Try
                ' ParseExact demands an exact match with the pattern under the invariant culture
                ' and throws FormatException otherwise; the Catch turns that into Now.
                result = Date.ParseExact(str, parseformat, culture)
            Catch ex As Exception
                result = Now
            End Try
        End If
        Return result
    End Function
#End Region

#Region "Time"
    Public Shared ReadOnly Property TimeFormats As List(Of String)
        Get
            Return New List(Of String) From {"", "", "", "", ""}
        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue gives an empty result, and every other branch formats with the invariant
    ''' culture. When showseconds is set, the pattern is chosen by an exact match of the whole
    ''' format string, and an unknown format goes to Case Else. Without seconds, a substring test is
    ''' made before the format is used as given.
    ''' </summary>
    Public Shared Function TimeTS(ByVal time As Date, ByVal showseconds As Boolean, ByVal format As String) As String
        Dim result As String
        If time = Date.MinValue Then
            result = String.Empty
        ElseIf format = String.Empty Then
            result = time.ToString("", CultureInfo.InvariantCulture)
        ElseIf showseconds Then
            Select Case format
                Case ""
                    result = time.ToString("", CultureInfo.InvariantCulture)
                Case ""
                    result = time.ToString("", CultureInfo.InvariantCulture)
                Case ""
                    result = time.ToString("", CultureInfo.InvariantCulture)
                Case ""
                    result = time.ToString("", CultureInfo.InvariantCulture)
                Case ""
                    result = time.ToString("", CultureInfo.InvariantCulture)
                Case Else
                    result = time.ToString("", CultureInfo.InvariantCulture)
            End Select
        ElseIf format.Contains("") Then
            result = time.ToString("", CultureInfo.InvariantCulture)
        Else
            result = time.ToString(format, CultureInfo.InvariantCulture)
        End If
        Return result
    End Function

    Public Shared Function TimespanTS(ByVal timespan As System.TimeSpan) As String
        Dim result As String
        ' TimeSpan is a value type, so comparing it with Nothing compares it with TimeSpan.Zero; a
        ' zero duration therefore takes this branch and not the rounding below.
        If timespan = Nothing Then
            result = ""
        ElseIf timespan.TotalSeconds < 0 Then
            result = ""
        Else
            ' Ceiling rounds up to whole seconds, so 90.2 s shows as 91 s and 0.1 s as 1 s, while
            ' 90.0 s stays at 90 s.
            Dim rounded As System.TimeSpan = System.TimeSpan.FromSeconds(Math.Ceiling(timespan.TotalSeconds))
            result = rounded.ToString("")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Splits a minute count into hours, minutes and seconds. For example, 75.5 minutes gives 4530
    ''' s, then hours = Floor(4530/3600) = 1, mins = Floor(930/60) = 15 and secs = 4530 - 3600 - 900
    ''' = 30.
    ''' </summary>
    Public Shared Function TimeDoubleTS(ByVal minutes As Double) As String
        Dim result As String
        If Double.IsNaN(minutes) Then
            result = ""
        ElseIf Double.IsInfinity(minutes) Then
            result = ""
        Else
            Dim hours, mins, secs As Double
            Dim s As String = String.Empty
            Dim value As Double = minutes
            ' A negative value is split as its magnitude with a prefix added, so -75.5 yields the
            ' same 1, 15 and 30 parts as 75.5.
            If minutes < 0 Then
                value = Math.Abs(minutes)
                s &= ""
            End If
            ' Math.Round without a mode rounds halves to even, so 0.0375 minutes (2.25 s) gives 2
            ' s and a value landing exactly on x.5 s goes to the nearest even second.
            Dim totalsecs As Double = Math.Round(value * 60)
            hours = Math.Floor(totalsecs / 3600)
            mins = Math.Floor((totalsecs - hours * 3600) / 60)
            secs = totalsecs - hours * 3600 - mins * 60
            s = s & hours.ToString("") & "" & mins.ToString("") & "" & secs.ToString("")
            result = s
        End If
        Return result
    End Function

    Public Shared Function DateTimeTS(ByVal d As Date, ByVal showseconds As Boolean, ByVal dateformat As String, ByVal timeformat As String, Optional ByVal insertlinebetweendateandtime As Boolean = False) As String
        Dim result As String
        ' This check comes first because DateTS and TimeTS would each return an empty part for
        ' Date.MinValue; both parts come from the same d, and the flag only chooses which joiner
        ' goes between them.
        If d = Date.MinValue Then
            result = ""
        Else
            Dim datestring As String = DateTS(d, dateformat)
            Dim timestring As String = TimeTS(d, showseconds, timeformat)
            If insertlinebetweendateandtime Then
                result = datestring & "" & timestring
            Else
                result = datestring & "" & timestring
            End If
        End If
        Return result
    End Function
#End Region

#Region "Double"
    Public Shared Function DoubleFS(ByVal value As String) As Double
        Dim result As Double
        ' The null-conditional passes Nothing to TryParse when value is Nothing, and TryParse then
        ' returns False. With NumberStyles.Any under the invariant culture, signs, exponents,
        ' group separators and currency symbols are accepted. Any failure gives NaN, which
        ' DoubleTS formats through its NaN branch.
        If Not Double.TryParse(value?.Replace("", ""), NumberStyles.Any, CultureInfo.InvariantCulture, result) Then
            result = Double.NaN
        End If
        Return result
    End Function

    ''' <summary>
    ''' Values 0 to 4 for decimals round half away from zero, so 0.5 at 0 decimals gives 1 and -0.5
    ''' gives -1, not 0 as the default to-even rounding would. Any other count, negative ones
    ''' included, skips rounding and uses the default ToString with the current culture.
    ''' </summary>
    Public Shared Function DoubleTS(ByVal value As Double, ByVal decimals As Integer) As String
        Dim result As String
        If Double.IsNaN(value) Then
            result = ""
        ElseIf Double.IsInfinity(value) Then
            result = ""
        Else
            Dim rounded As Double
            Select Case decimals
                Case 0
                    rounded = Math.Round(value, 0, MidpointRounding.AwayFromZero)
                    result = rounded.ToString("")
                Case 1
                    rounded = Math.Round(value, 1, MidpointRounding.AwayFromZero)
                    result = rounded.ToString("")
                Case 2
                    rounded = Math.Round(value, 2, MidpointRounding.AwayFromZero)
                    result = rounded.ToString("")
                Case 3
                    rounded = Math.Round(value, 3, MidpointRounding.AwayFromZero)
                    result = rounded.ToString("")
                Case 4
                    rounded = Math.Round(value, 4, MidpointRounding.AwayFromZero)
                    result = rounded.ToString("")
                Case Else
                    result = value.ToString()
            End Select
        End If
        Return result
    End Function
#End Region

#Region "Name"
    Public Shared ReadOnly Property NameFormats As List(Of String)
        Get
            Return New List(Of String) From {"", "", "", "", "", ""}
        End Get
    End Property

    ''' <summary>
    ''' Each branch trims the parts it uses and skips the ones that are Nothing or whitespace. It
    ''' adds a separator only when name already holds text, so missing parts leave no leading or
    ''' doubled separators. An unmatched format goes to Case Else, which joins first, middle and
    ''' last name exactly like the second case.
    ''' </summary>
    Public Shared Function NameTs(ByVal firstname As String, ByVal middlename As String, ByVal lastname As String, ByVal format As String) As String
        Dim result As String
        Select Case format
            Case ""
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    name &= firstname.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(middlename) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    ' Only the first character of the middle name is kept, so "Anne" contributes
                    ' "A" followed by the literal appended here.
                    name = name & middlename.First() & ""
                End If
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= lastname.Trim()
                End If
                result = name
            Case ""
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    name &= firstname.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(middlename) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= middlename.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= lastname.Trim()
                End If
                result = name
            Case ""
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    name &= firstname.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= lastname.Trim()
                End If
                result = name
            Case ""
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    ' This format reduces the first name to its first character, and the last name
                    ' is kept in full.
                    name = name & firstname.First() & ""
                End If
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= lastname.Trim()
                End If
                result = name
            ' This branch and the next put the last name first; this one drops the middle name.
            Case ""
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    name &= lastname.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= firstname.Trim()
                End If
                result = name
            Case ""
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    name &= lastname.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(middlename) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= middlename.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= firstname.Trim()
                End If
                result = name
            Case Else
                Dim name As String = String.Empty
                If Not String.IsNullOrWhiteSpace(firstname) Then
                    name &= firstname.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(middlename) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= middlename.Trim()
                End If
                If Not String.IsNullOrWhiteSpace(lastname) Then
                    If Not String.IsNullOrWhiteSpace(name) Then
                        name &= ""
                    End If
                    name &= lastname.Trim()
                End If
                result = name
        End Select
        Return result
    End Function
#End Region

#Region "File names"
    ''' <summary>
    ''' A Date.MinValue input is replaced by Now before FileNameDate is called, so the date part and
    ''' the three time parts all come from the same dt and always describe the same moment.
    ''' </summary>
    Public Shared Function FileNameDateTime(ByVal d As Date) As String
        Dim dt As Date
        If d = Date.MinValue Then
            dt = Now
        Else
            dt = d
        End If
        Dim datestring As String = FileNameDate(dt)
        Return datestring & "" & dt.ToString("") & "" & dt.ToString("") & "" & dt.ToString("") & ""
    End Function

    Public Shared Function FileNameDate(ByVal d As Date) As String
        Dim result As String
        If d = Date.MinValue Then
            result = Now.ToString("")
        Else
            result = d.ToString("")
        End If
        Return result
    End Function

    ''' <summary>
    ''' The result goes back through the ByRef parameter. Each Replace removes every occurrence of
    ''' one string, in the order listed. name must not be Nothing, because the first Replace call
    ''' would then throw a NullReferenceException.
    ''' </summary>
    Public Shared Sub CleanFileName(ByRef name As String)
        Dim s As String = name
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        s = s.Replace("", String.Empty)
        name = s
    End Sub
#End Region

#Region "Temperature"
    Public Shared Function TemperatureUnitToString(ByVal unit As TemperatureUnit) As String
        Dim result As String
        ' F and C each map to their own string; any other enum value falls to Case Else.
        Select Case unit
            Case TemperatureUnit.F
                result = ""
            Case TemperatureUnit.C
                result = ""
            Case Else
                result = ""
        End Select
        Return result
    End Function

    Public Shared Function TemperatureUnitToString_nospecialchar(ByVal unit As TemperatureUnit) As String
        Dim result As String
        ' Uses the same three-way mapping as TemperatureUnitToString, with a separate set of
        ' result strings.
        Select Case unit
            Case TemperatureUnit.F
                result = ""
            Case TemperatureUnit.C
                result = ""
            Case Else
                result = ""
        End Select
        Return result
    End Function
#End Region

    ''' <summary>
    ''' Orders strings by StrCmpLogicalW from shlwapi.dll, which compares runs of digits by numeric
    ''' value, so "file2" sorts before "file10". This works only on Windows, where that library
    ''' exists.
    ''' </summary>
    Public Class LogicalStringComparer
        Implements IComparer, IComparer(Of String)

        ''' <summary>
        ''' CharSet.Unicode matches the wide-character entry point, so strings are marshalled as
        ''' UTF-16 without conversion.
        ''' </summary>
        <DllImport("shlwapi.dll", EntryPoint:="StrCmpLogicalW", CharSet:=CharSet.Unicode)>
        Private Shared Function StrCmpLogicalW(ByVal x As String, ByVal y As String) As Integer
        End Function

        Private Function IComparer_Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' The non-generic overload converts both objects with CStr, so ArrayList-style sorts
            ' use the same logical ordering as the generic one.
            Return Compare(CStr(x), CStr(y))
        End Function

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            Return StrCmpLogicalW(x, y)
        End Function
    End Class

End Class
