''' <summary>
''' The table families. The program offers default and custom planning for the families below
''' Saturation (value 6) and compares against that number, so the order is fixed.
''' </summary>
Public Enum TableFamily
    DCIEM_Air
    DCIEM_Trimix
    McDermott_Trimix
    MT92
    Norwegian
    USN
    Saturation
    CFSTT
End Enum

Public Enum DepthUnit
    FSW
    MSW
End Enum

Public Enum DiveTypes
    DefaultPlanning
    Unplanned
    Custom
End Enum

''' <summary>
''' Tables whose name holds Strings.Table_Contains_Workload offer Light, Low, Medium and Heavy;
''' the others offer Low_Medium in place of Light and Heavy.
''' </summary>
Public Enum Workloads
    Low_Medium
    Light
    Low
    Medium
    Heavy
End Enum

Public Enum ThermalComforts
    Comfortable
    Cold
End Enum

Public Enum RepetitiveDataSource
    FromData
    Custom
End Enum

''' <summary>
''' The phases of a dive outline, in the order a dive runs through them.
''' </summary>
Public Enum DecoStatus
    Stage0_dive_not_started
    Stage1_dive_is_started
    Stage2_bottom_is_reached
    Stage3_dive_is_finished
    Stage4_surface_is_reached
End Enum
