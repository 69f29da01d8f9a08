''' <summary>
''' Connection state an ISensor reports through Status: inactive, active or lost.
''' </summary>
Public Enum DeviceStatus
    Inactive
    Active
    Lost
End Enum
