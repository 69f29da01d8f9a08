' Enumerations for video input formats and on-screen overlay item types, in the VideoLibrary
' namespace.
Namespace VideoLibrary
Public Enum VideoInputTypes
    CVBS
    CVI
    AHD
    TVI
    MJPEG
    MPEG4
    H264
    H265
    Unknown
    ''' <summary>
    ''' Members are numbered from 0 in order, so NoSignal is 9 and Disconnected is 10; inserting a
    ''' member shifts every later value.
    ''' </summary>
    [NoSignal]
    ''' <summary>
    ''' Camera was disconnected
    ''' </summary>
    Disconnected
End Enum

Public Enum VideoOSDType
    OSD_Empty
    OSD_Date
    OSD_Company
    OSD_Diver
    OSD_Depth
    OSD_Temperature
    OSD_Gas
    OSD_Modbus
    OSD_Position
    OSD_Thickness
    OSD_Text
End Enum
End Namespace
