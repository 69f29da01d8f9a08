''' <summary>
''' The library's display texts. The family names are what DecoStringUtilities reads and writes;
''' Table_Low_Medium, Table_Light and Table_Heavy are the Workloads names.
''' </summary>
Public Class Strings
    Public Shared ReadOnly Property Table_Family_DCIEM_Air As String = "DCIEM Air"
    Public Shared ReadOnly Property Table_Family_DCIEM_Trimix As String = "DCIEM Trimix"
    Public Shared ReadOnly Property Table_Family_McD_Trimix As String = "McDermott Trimix"
    Public Shared ReadOnly Property Table_Family_MT92 As String = "MT92"
    Public Shared ReadOnly Property Table_Family_Norwegian As String = "Norwegian"
    Public Shared ReadOnly Property Table_Family_USN_ExN2 As String = "USN"
    Public Shared ReadOnly Property Table_Family_Sat As String = "Saturation"
    Public Shared ReadOnly Property Table_Family_CFSTT As String = "CFSTT"

    ''' <summary>
    ''' The table name of a family that has no table of its own: the family as a whole.
    ''' </summary>
    Public Shared ReadOnly Property Table_Entirely As String = "Entire family"
    Public Shared ReadOnly Property Table_Contains_Workload As String = "Workload"
    Public Shared ReadOnly Property Table_Low_Medium As String = Workloads.Low_Medium.ToString
    Public Shared ReadOnly Property Table_Light As String = Workloads.Light.ToString
    Public Shared ReadOnly Property Table_Heavy As String = Workloads.Heavy.ToString

    Public Shared ReadOnly Property Dive_Step_ChangeDepth As String = "Change depth"
    Public Shared ReadOnly Property Dive_Step_Ascent As String = "Ascent"
    Public Shared ReadOnly Property Dive_Step_Decompression As String = "Decompression"
    Public Shared ReadOnly Property Dive_Step_Stop As String = "Stop"
    Public Shared ReadOnly Property Dive_Level As String = "Level"

    Public Shared ReadOnly Property Gas_Air As String = "Air"
    Public Shared ReadOnly Property Gas_Nitrox As String = "EAN"

    Public Shared ReadOnly Property Schedule_NoTable As String = "No table"
    Public Shared ReadOnly Property Schedule_OutsideTable As String = "Outside the table"

    Public Shared ReadOnly Property Unit_FSW As String = "fsw"
    Public Shared ReadOnly Property Unit_MSW As String = "msw"
    Public Shared ReadOnly Property Unit_PerMinute As String = "/min"
End Class
