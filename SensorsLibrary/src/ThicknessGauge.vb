Imports System.Xml

''' <summary>
''' A Cygnus ultrasonic thickness gauge on a hub. It only transmits (about four packets a
''' second) and has no bus address (-1). Value is the thickness in mm, or in inches when
''' Imperial, corrected from the gauge's 6400 m/s to Velocity; NaN when the gauge has no
''' reading. Strength is the echo count (0 to 3).
''' </summary>
Public Class ThicknessGauge
    Inherits SensorDevice
    Implements IThicknessGauge

    ''' <summary>
    ''' Sound velocity the gauge's own readings are worked out for, in m/s.
    ''' </summary>
    Const GAUGE_VELOCITY As Double = 6400

    ReadOnly Property Value As Double = Double.NaN Implements IThicknessGauge.Value
    ReadOnly Property Strength As Integer Implements IThicknessGauge.Strength
    Property Imperial As Boolean Implements IThicknessGauge.Imperial
    Property Velocity As Short = GAUGE_VELOCITY Implements IThicknessGauge.Velocity
    Property Range As SensorHub.CygnusRange Implements IThicknessGauge.Range
    Property Echo As SensorHub.CygnusEcho Implements IThicknessGauge.Echo
    Property DeepCoat As Boolean Implements IThicknessGauge.DeepCoat
    Property Probe As SensorHub.CygnusProbe Implements IThicknessGauge.Probe

    Private ReadOnly Property Reading As Boolean Implements IThicknessGauge.IsReading
        Get
            Return IsReading
        End Get
    End Property

    Friend Sub New(node As XmlNode)
        MyBase.New(SensorTypes.Cygnus, -1, Nothing, "")
        LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' The gauge has no address of its own; the one given is not kept.
    ''' </summary>
    Friend Sub New(address As Integer, Optional name As String = "")
        MyBase.New(SensorTypes.Cygnus, -1, Nothing, name)
    End Sub

    ''' <summary>
    ''' The gauge takes no commands on its serial line, so Range, Echo, DeepCoat and Probe are
    ''' kept with the sensor list, as set on the gauge itself.
    ''' </summary>
    Public Function SetConfigurationAsync() As Task Implements IThicknessGauge.SetConfigurationAsync
        Return Task.Run(Sub() SM_UpdateThicknessGauge(Me))
    End Function

    Protected Overrides Function ReadFromHub() As Boolean
        Dim strength As Integer
        _Value = Decode(Master.Cygnus_ReadPacket(), Velocity, Imperial, strength)
        _Strength = strength
        Return True
    End Function

    ''' <summary>
    ''' Status bits: 6 high resolution, 5 inches, 4 high range, 3-2 echo count, 0 no reading.
    ''' Metric readings have 1 decimal (2 in high resolution), inch readings 3 (4); high range
    ''' has one decimal less.
    ''' </summary>
    Friend Shared Function Decode(packet() As Byte, velocity As Double, imperial As Boolean, ByRef strength As Integer) As Double
        Dim status = packet(1)
        strength = (status >> 2) And 3
        If packet.Length < 7 OrElse (status And 1) <> 0 Then Return Double.NaN
        Dim digits = Integer.Parse(Text.Encoding.ASCII.GetString(packet, 2, 4).Trim, Globalization.CultureInfo.InvariantCulture)
        Dim inches = (status And &H20) <> 0
        Dim decimals = If(inches, 3, 1) + If((status And &H40) <> 0, 1, 0) - If((status And &H10) <> 0, 1, 0)
        Dim reading = digits / Math.Pow(10, decimals) * velocity / GAUGE_VELOCITY
        If inches AndAlso Not imperial Then reading *= 25.4
        If imperial AndAlso Not inches Then reading /= 25.4
        Return reading
    End Function

    Protected Overrides Sub WriteSettings(xmlDoc As XmlDocument, node As XmlElement)
        AppendChild(xmlDoc, node, Imperial, "Imperial")
        AppendChild(xmlDoc, node, Velocity, "Velocity")
        AppendChild(xmlDoc, node, Range, "Range")
        AppendChild(xmlDoc, node, Echo, "Echo")
        AppendChild(xmlDoc, node, DeepCoat, "DeepCoat")
        AppendChild(xmlDoc, node, Probe, "Probe")
    End Sub

    Protected Overrides Sub ReadSettings(node As XmlNode)
        Imperial = LoadElement_Boolean(node, "Imperial", False)
        Velocity = LoadElement_Integer(node, "Velocity", GAUGE_VELOCITY)
        Range = LoadElement_Enum(Of SensorHub.CygnusRange)(node, "Range")
        Echo = LoadElement_Enum(Of SensorHub.CygnusEcho)(node, "Echo")
        DeepCoat = LoadElement_Boolean(node, "DeepCoat", False)
        Probe = LoadElement_Enum(Of SensorHub.CygnusProbe)(node, "Probe")
    End Sub
End Class
