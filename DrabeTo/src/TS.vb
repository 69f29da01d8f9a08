''' <summary>
''' Texts of the statistics export (headers and cell texts), kept in the hidden table (aaa.ado).
''' </summary>
Friend NotInheritable Class TS
    ''' <summary>
    ''' StatsReport2.WriteDiveRow lowers each step's gas with ToLower and then compares it with Air.
    ''' A step therefore matches only if Air returns text with no capitals: a gas of AIR lowers to
    ''' air and equals Air only when Air is all lower case.
    ''' </summary>
    Friend Shared Function Air() As String
        Return aaa.ado.Text3109()
    End Function
    ''' <summary>
    ''' AriaCompressa fills column 12 when the dive is not nitrox and no schedule step names a gas
    ''' other than air. MiscelaGassosa fills that column for nitrox dives.
    ''' </summary>
    Friend Shared Function AriaCompressa() As String
        Return aaa.ado.Text3110()
    End Function
    Friend Shared Function BirthDate() As String
        Return aaa.ado.Text3111()
    End Function
    Friend Shared Function BottomTime() As String
        Return aaa.ado.Text3112()
    End Function
    Friend Shared Function Data() As String
        Return aaa.ado.Text3113()
    End Function
    Friend Shared Function Deco() As String
        Return aaa.ado.Text3114()
    End Function
    Friend Shared Function DecoStop() As String
        Return aaa.ado.Text3115()
    End Function
    Friend Shared Function Diver() As String
        Return aaa.ado.Text3116()
    End Function
    Friend Shared Function Divers() As String
        Return aaa.ado.Text3117()
    End Function
    Friend Shared Function DivingType() As String
        Return aaa.ado.Text3118()
    End Function
    Friend Shared Function Familia() As String
        Return aaa.ado.Text3119()
    End Function
    Friend Shared Function Gas() As String
        Return aaa.ado.Text3120()
    End Function
    ''' <summary>
    ''' InDeco and NoDeco are written both to column 14 (whether the schedule needs decompression)
    ''' and to column 23 (whether the multi-level dive is valid), so changing either text changes
    ''' both columns.
    ''' </summary>
    Friend Shared Function InDeco() As String
        Return aaa.ado.Text3121()
    End Function
    Friend Shared Function IncrementDi() As String
        Return aaa.ado.Text3122()
    End Function
    Friend Shared Function Increments() As String
        Return aaa.ado.Text3123()
    End Function
    Friend Shared Function Location() As String
        Return aaa.ado.Text3124()
    End Function
    Friend Shared Function MaxCompartmentDeltaP() As String
        Return aaa.ado.Text3125()
    End Function
    Friend Shared Function MiscelaGassosa() As String
        Return aaa.ado.Text3126()
    End Function
    Friend Shared Function MultiLevelDive() As String
        Return aaa.ado.Text3127()
    End Function
    Friend Shared Function NoDeco() As String
        Return aaa.ado.Text3128()
    End Function
    ''' <summary>
    ''' NoIncrement is the fill text for four columns: 16 when there are no increments, 21 when no
    ''' repetitive dive is active, and 19 and 22 when no schedule is selected.
    ''' </summary>
    Friend Shared Function NoIncrement() As String
        Return aaa.ado.Text3129()
    End Function
    Friend Shared Function NonConformities() As String
        Return aaa.ado.Text3130()
    End Function
    Friend Shared Function NumeroImmersione() As String
        Return aaa.ado.Text3131()
    End Function
    Friend Shared Function ProjectTasks() As String
        Return aaa.ado.Text3132()
    End Function
    Friend Shared Function RG_dopoLaMs() As String
        Return aaa.ado.Text3133()
    End Function
    Friend Shared Function RiarrivoRG() As String
        Return aaa.ado.Text3134()
    End Function
    ''' <summary>
    ''' Space joins the dive-number prefix to the number in column 1, and the depth to its unit in
    ''' column 20.
    ''' </summary>
    Friend Shared Function Space() As String
        Return aaa.ado.Text3135()
    End Function
    Friend Shared Function Supervisor() As String
        Return aaa.ado.Text3136()
    End Function
    Friend Shared Function Tenders() As String
        Return aaa.ado.Text3137()
    End Function
    Friend Shared Function WorkLoad() As String
        Return aaa.ado.Text3138()
    End Function
    Friend Shared Function coordinates() As String
        Return aaa.ado.Text3139()
    End Function
    Friend Shared Function divingStartTime() As String
        Return aaa.ado.Text3140()
    End Function
End Class
