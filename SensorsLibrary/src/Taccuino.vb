' Defines hub kinds and sensor types; SensorTypes starts with Undefined, its zero default.
#Region "Enums"

Public Enum SensorHubType
    KellerDepthmeter
    SatSystemsGasAnalyzer
    LorrotroGasAnalyzer
    NmeaPositioningDevice
    CygnusThicknessGauge
    ModbusGeneric
End Enum

Public Enum SensorTypes
    Undefined
    Keller
    Lorrotro
    SatSystems
    Cygnus
    NmeaPos
    Modbus
End Enum

#End Region
