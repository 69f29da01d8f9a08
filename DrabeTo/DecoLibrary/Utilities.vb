''' <summary>
''' Names of families, workloads, thermal comforts and units, both ways.
''' </summary>
Public Class DecoStringUtilities

    Public Shared Function GetTableFamilyStr(f As TableFamily) As String
        Select Case f
            Case TableFamily.DCIEM_Air : Return Strings.Table_Family_DCIEM_Air
            Case TableFamily.DCIEM_Trimix : Return Strings.Table_Family_DCIEM_Trimix
            Case TableFamily.McDermott_Trimix : Return Strings.Table_Family_McD_Trimix
            Case TableFamily.MT92 : Return Strings.Table_Family_MT92
            Case TableFamily.Norwegian : Return Strings.Table_Family_Norwegian
            Case TableFamily.USN : Return Strings.Table_Family_USN_ExN2
            Case TableFamily.Saturation : Return Strings.Table_Family_Sat
            Case Else : Return Strings.Table_Family_CFSTT
        End Select
    End Function

    ''' <summary>
    ''' An unknown name gives the chamber family, which is always offered.
    ''' </summary>
    Public Shared Function GetTableFamily(s As String) As TableFamily
        For Each f As TableFamily In [Enum].GetValues(GetType(TableFamily))
            If GetTableFamilyStr(f) = s Then Return f
        Next
        Return TableFamily.CFSTT
    End Function

    Public Shared Function GetWorkloadStr(w As Workloads) As String
        Return w.ToString
    End Function

    ''' <summary>
    ''' The workload of that name as the table offers it: Low_Medium on a workload table gives Low,
    ''' Low or Medium on another table gives Low_Medium.
    ''' </summary>
    Public Shared Function GetWorkload(s As String, tableName As String) As Workloads
        Dim w As Workloads
        If Not [Enum].TryParse(s, w) Then w = Workloads.Low_Medium
        Dim workloadTable As Boolean = tableName IsNot Nothing AndAlso tableName.Contains(Strings.Table_Contains_Workload)
        If workloadTable AndAlso w = Workloads.Low_Medium Then Return Workloads.Low
        If Not workloadTable AndAlso (w = Workloads.Low OrElse w = Workloads.Medium) Then Return Workloads.Low_Medium
        Return w
    End Function

    Public Shared Function GetThermalComfortStr(t As ThermalComforts) As String
        Return t.ToString
    End Function

    Public Shared Function GetThermalComfort(s As String) As ThermalComforts
        Dim t As ThermalComforts
        If [Enum].TryParse(s, t) Then Return t
        Return ThermalComforts.Comfortable
    End Function

    Public Shared Function GetDepthUnitStr(u As DepthUnit) As String
        If u = DepthUnit.MSW Then Return Strings.Unit_MSW
        Return Strings.Unit_FSW
    End Function

    Public Shared Function GetSpeedUnitStr(u As DepthUnit) As String
        Return GetDepthUnitStr(u) & Strings.Unit_PerMinute
    End Function
End Class

''' <summary>
''' Depth from pressure, equivalent air depth and oxygen partial pressure. One bar of depth in a
''' unit is Core's factor for that unit; the surface counts as one bar.
''' </summary>
Public Class DecoConversionUtilities

    Public Shared Function BarToDepthConverter(u As DepthUnit) As Double
        If u = DepthUnit.MSW Then Return Core.BarToMSWConverter
        Return Core.BarToFSWConverter
    End Function

    ''' <summary>
    ''' The depth of a pressure difference to the surface (bar).
    ''' </summary>
    Public Shared Function BarToDepth(bar As Double, u As DepthUnit) As Double
        Return bar * BarToDepthConverter(u)
    End Function

    ''' <summary>
    ''' The depth at which air holds as much nitrogen as the mix with o2Percent oxygen at depth.
    ''' </summary>
    Public Shared Function GetEquivalentAirDepth(depth As Double, o2Percent As Double, u As DepthUnit) As Double
        Dim surface As Double = BarToDepthConverter(u)
        Return (depth + surface) * (1 - o2Percent / 100) / 0.79 - surface
    End Function

    ''' <summary>
    ''' The oxygen partial pressure (bar) of the mix at depth.
    ''' </summary>
    Public Shared Function GetPartialPressureOxygen(depth As Double, o2Percent As Double, u As DepthUnit) As Double
        Return o2Percent / 100 * (depth / BarToDepthConverter(u) + 1)
    End Function
End Class
