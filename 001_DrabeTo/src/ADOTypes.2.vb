''' <summary>
''' CVBS is 0 and is the default; Unknown is not.
''' </summary>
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
    [NoSignal]
    ''' <summary>
    ''' Camera was disconnected
    ''' </summary>
    Disconnected
End Enum

Public Enum VideoOSDType
    Empty
    ''' <summary>
    ''' Brackets are needed because Date is a Visual Basic keyword.
    ''' </summary>
    [Date]
    Company
    Diver
    Depth
    Temperature
    Gas
    Modbus
    Position
    Thickness
    Text
End Enum
