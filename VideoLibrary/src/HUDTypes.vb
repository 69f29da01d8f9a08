' Enumerations for video quality, decoder choice, preview size and quad-screen layout, in the
' VideoLibrary namespace.
Namespace VideoLibrary
Public Enum VideoQuality
    Low
    Medium
    High
    VeryHigh
    Custom
End Enum

Public Enum VideoDecoder
    ''' <summary>
    ''' Default is a Visual Basic keyword, so this member name needs brackets; it has the value 0.
    ''' </summary>
    [Default]
    D3D11
    DXVA2_Native
    DXVA2_Copyback
    Intel_QuickSync
    Broadcom_CrystalHD
    No_Acceleration
End Enum


Public Enum VideoPreview
    NA
    SD
    HD
End Enum

Public Enum VideoQuadDisplay
    OneByOne
    OneInOne
    OneLeftTwoRight
    OneLeftThreeRight
    TwoByTwo
    OneOverOne
End Enum
End Namespace
