Namespace VideoLibrary
''' <summary>
''' PAL is 0, the default when unset.
''' </summary>
Public Enum VideoStandard
    PAL
    NTSC
End Enum

''' <summary>
''' EVR is 0, the default when unset.
''' </summary>
Public Enum VideoRenderer
    EVR
    VMR7
    VMR9
End Enum

Public Enum VideoRatio
    R4_3
    R16_9
End Enum

Public Enum CameraType
    onvif
End Enum

Public Enum CameraStatus
    Inactive
    Active
    Lost
End Enum

Public Enum ColorParameters
    Brightness
    Contrast
    Saturation
End Enum

''' <summary>
''' One colour setting; Value runs from 0 to 100.
''' </summary>
Public Class ColorParameter
    Public Property Type As ColorParameters
    Public Property Value As Integer
End Class
End Namespace
