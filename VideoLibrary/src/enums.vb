' Declares the choices for video container format and video input source.
Namespace VideoLibrary
Public Enum VideoFormat
    MPEGTS
    MP4
End Enum

Public Enum VideoSource
    ''' <summary>
    ''' Auto has value zero, so an unassigned VideoSource defaults to it.
    ''' </summary>
    Auto
    AHD
End Enum
End Namespace
