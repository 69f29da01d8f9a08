''' <summary>
''' Values follow declaration order from 0, so reordering or inserting members in any enum in this
''' file changes the numbers behind the names.
''' </summary>
Public Enum ColorThemes
    Blue
    Green
    Red
End Enum

''' <summary>
''' Available is 0, so an unset field reads as Available rather than Unknown.
''' </summary>
Public Enum DiveTeamRole
    ''' <summary>
    ''' Diver is not on the diveteam
    ''' </summary>
    Available
    ''' <summary>
    ''' Diver is a supervisor
    ''' </summary>
    Supervisor
    ''' <summary>
    ''' Diver is a diver
    ''' </summary>
    Diver
    ''' <summary>
    ''' Diver is a tender
    ''' </summary>
    Tender
    ''' <summary>
    ''' Diver is another type of worker
    ''' </summary>
    Other
    ''' <summary>
    ''' DiveWorkerTypes was not defined- shuoldn't happen
    ''' </summary>
    Unknown
End Enum


''' <summary>
''' Triggered shares 1 with Displayed and Untriggered shares 2 with AwaitingTrigger, so comparisons
''' cannot tell the pairs apart and ToString may return either name.
''' </summary>
Public Enum DiveAlarmStatus
    Disabled
    Displayed
    AwaitingTrigger

    ''' <summary>
    ''' Skipped is fixed at 3; a new member added after AwaitingTrigger would also get 3 and collide
    ''' with it.
    ''' </summary>
    Triggered = Displayed
    ''' <summary>
    ''' ActiveDive alarm has been skipped, hide it under other triggered alarms
    ''' </summary>
    Skipped = 3
    ''' <summary>
    ''' ActiveDive alarm has been untriggered, move it to the last position until it gets triggered again
    ''' </summary>
    Untriggered = AwaitingTrigger

End Enum

''' <summary>
''' B is 0 and YI is 8.
''' </summary>
Public Enum FileSizeUnits
    B
    KB
    MB
    GB
    TB
    PB
    EB
    ZI
    YI
End Enum

Public Enum Languages
    English
    Français
    Español
    Deutsch
    Norsk
End Enum


Public Enum TemperatureUnit
    F
    C
End Enum

''' <summary>
''' ConfiguringDepthmeters is 0 and is therefore the default status.
''' </summary>
Public Enum DiveStatus
    ''' <summary>
    ''' No sensor is assigned
    ''' </summary>
    ConfiguringDepthmeters
    ReadyToDive
    Descent
    BottomWork
    Ascent
    WaterDecompression
    SurfaceDecompression
    Completed
    Archived
End Enum


''' <summary>
''' Ok and Yes have the same values as in MbButtons; from 2 on the two enums mean different things
''' (No here, YesNo there).
''' </summary>
Public Enum MbResult
    Ok
    Yes
    No
    Cancel
    ''' <summary>
    ''' Validate a request
    ''' </summary>
    Apply
End Enum

Public Enum MbButtons
    Ok
    Yes
    ''' <summary>
    ''' Create a yes/No question
    ''' </summary>
    YesNo
    YesNoCancel
    OkCancel
    ''' <summary>
    ''' Validate a pening request
    ''' </summary>
    ApplyCancel
    Yes_No = YesNo
    YesOnly = Yes
End Enum

Public Enum PressureUnit
    bar
    psi
    kPa
End Enum

Public Enum SettingTypes
    DefaultSetting
    CustomSettings
    NoSetting
End Enum

''' <summary>
''' Notify is 0 and is therefore the default action.
''' </summary>
Public Enum DiveThresholdActions
    ''' <summary>
    ''' Notify the ActiveDive Supervisor with an alarm
    ''' </summary>
    Notify
    ''' <summary>
    ''' Take automatic action on the ActiveDive regarding the threshold
    ''' </summary>
    AutomaticAction
    ''' <summary>
    ''' Do nothing
    ''' </summary>
    DoNothing
End Enum

Public Enum FileTypes
    Other
    VideoFile
    TextFile
    AudioFile
    DataFile
    ImageFile
    Folder
End Enum
