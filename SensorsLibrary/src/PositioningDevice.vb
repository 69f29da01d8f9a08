Imports System.Xml
Imports SensorsLibrary.NmeaParser

''' <summary>
''' An NMEA 0183 GPS on a hub. It has no bus address (-1); its Serial is the port name of the
''' hub it talks on. Each read takes one burst of sentences; multi-part GSV groups are merged.
''' </summary>
Public Class PositioningDevice
    Inherits SensorDevice
    Implements IPositioningDevice

    ReadOnly Property FixedData As NmeaFixedData Implements IPositioningDevice.FixedData
    ReadOnly Property Position As NmeaPosition Implements IPositioningDevice.Position
    ReadOnly Property Precision As NmeaPrecision Implements IPositioningDevice.Precision
    ReadOnly Property Satellites As NmeaSatellites Implements IPositioningDevice.Satellites
    ReadOnly Property SpecificData As NmeaSpecificData Implements IPositioningDevice.SpecificData
    ReadOnly Property SpeedDirection As NmeaSpeedDirection Implements IPositioningDevice.SpeedDirection
    ReadOnly Property TimeDate As NmeaTimeDate Implements IPositioningDevice.TimeDate

    Private ReadOnly Property Reading As Boolean Implements IPositioningDevice.IsReading
        Get
            Return IsReading
        End Get
    End Property

    Friend Sub New(node As XmlNode)
        MyBase.New(SensorTypes.NmeaPos, -1, Nothing, "")
        LoadFromXmlNode(node)
    End Sub

    Friend Sub New(serial As String, Optional name As String = "")
        MyBase.New(SensorTypes.NmeaPos, -1, serial, name)
    End Sub

    ''' <summary>
    ''' Only sentences with a good checksum are taken; any of them counts as live data.
    ''' </summary>
    Protected Overrides Function ReadFromHub() As Boolean
        Dim lines = Master.Nmea_ReadBurst().Where(Function(l) NmeaParser.ChecksumNmea(l)).ToList
        For Each line In lines
            Try
                If line.Substring(3, 3) = "GSV" Then
                    NmeaParser.ParseNmeaSatellites(line, _Satellites)
                    Continue For
                End If
                For Each item In NmeaParser.ParseNmeaPacket(line)
                    If TypeOf item Is NmeaFixedData Then
                        _FixedData = item
                    ElseIf TypeOf item Is NmeaPosition Then
                        _Position = item
                    ElseIf TypeOf item Is NmeaPrecision Then
                        _Precision = item
                    ElseIf TypeOf item Is NmeaSpecificData Then
                        _SpecificData = item
                    ElseIf TypeOf item Is NmeaSpeedDirection Then
                        _SpeedDirection = item
                    ElseIf TypeOf item Is NmeaTimeDate Then
                        _TimeDate = item
                    End If
                Next
            Catch ex As Exception
            End Try
        Next
        Return lines.Count > 0
    End Function
End Class
