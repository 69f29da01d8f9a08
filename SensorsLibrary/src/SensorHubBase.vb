' Interfaces describing sensors and their transport. ISensorBase carries fixed identity (address,
' serial, type) and a writable link to the owning SensorHub. ISensor adds reading and status
' events, naming, a timestamp, an asynchronous read and XML save and load. Each device interface
' extends ISensor with its own measurements. ICommunicationHub abstracts a serial-style channel
' with open, close, reads, writes, baud rate and timeouts.
Imports SensorsLibrary.NmeaParser

#Region "Interfaces"

Public Interface ISensorBase

    ReadOnly Property Address As Integer
    ReadOnly Property Serial As String
    ReadOnly Property Type As SensorTypes
    ''' <summary>
    ''' Master is the only writable member of ISensorBase.
    ''' </summary>
    Property Master As SensorHub

End Interface

Public Interface ISensor
    Inherits ISensorBase

    Event NewReading As EventHandler
    Event NewStatus As EventHandler

    Property ID As String
    Property DeviceName As String
    ReadOnly Property Status As DeviceStatus
    ReadOnly Property ReadingTimeStamp As DateTime

    ''' <summary>
    ''' The Task carries no value; measurements are exposed through properties declared on the
    ''' derived interfaces.
    ''' </summary>
    Function ReadDataAsync() As Task
    ''' <summary>
    ''' Builds an element named nodename inside xmlDoc; LoadFromXmlNode takes a node back in.
    ''' </summary>
    Function CreateXmlNode(xmlDoc As Xml.XmlDocument, nodename As String) As Xml.XmlElement
    Sub LoadFromXmlNode(node As Xml.XmlNode)

End Interface

Public Interface IGasAnalyzer
    Inherits ISensor

    ''' <summary>
    ''' IsReading is declared separately on each device interface rather than once on ISensor.
    ''' </summary>
    ReadOnly Property IsReading() As Boolean
    ReadOnly Property Value1 As Double
    ReadOnly Property Unit1 As String
    ReadOnly Property Value2 As Double
    ReadOnly Property Unit2 As String
    ReadOnly Property Value3 As Double
    ReadOnly Property Unit3 As String
    ReadOnly Property Value4 As Double
    ReadOnly Property Unit4 As String

End Interface

Public Interface IThicknessGauge
    Inherits ISensor

    ReadOnly Property IsReading() As Boolean

    ReadOnly Property Value As Double
    ReadOnly Property Strength As Integer

    ''' <summary>
    ''' Configuration properties are settable, unlike the read-only measurements above; Range, Echo
    ''' and Probe use types nested in SensorHub.
    ''' </summary>
    Property Imperial As Boolean
    Property Velocity As Short
    Property Range As SensorHub.CygnusRange
    Property Echo As SensorHub.CygnusEcho
    Property DeepCoat As Boolean
    Property Probe As SensorHub.CygnusProbe

    Function SetConfigurationAsync() As Task

End Interface

Public Interface IDepthmeter
    Inherits ISensor

    ReadOnly Property IsReading() As Boolean

    ''' <summary>
    ''' Extra events beyond ISensor's NewReading and NewStatus.
    ''' </summary>
    Event NewMaxReading As EventHandler
    Event NewReference As EventHandler

    ReadOnly Property Pressure As Double
    ReadOnly Property PressureVariation As Double
    ReadOnly Property Temperature As Double
    ReadOnly Property SurfaceReferenceTimeStamp As DateTime
    ''' <summary>
    ''' The reference value is writable, while its timestamp is read-only.
    ''' </summary>
    Property SurfaceReference As Double

    Sub ToggleReferenceReading()
End Interface

Public Interface IPositioningDevice
    Inherits ISensor

    ReadOnly Property IsReading As Boolean
    ''' <summary>
    ''' These types come from the imported NmeaParser namespace.
    ''' </summary>
    ReadOnly Property FixedData As NmeaFixedData
    ReadOnly Property Position As NmeaPosition
    ReadOnly Property Precision As NmeaPrecision
    ReadOnly Property Satellites As NmeaSatellites
    ReadOnly Property SpecificData As NmeaSpecificData
    ReadOnly Property SpeedDirection As NmeaSpeedDirection
    ReadOnly Property TimeDate As NmeaTimeDate

End Interface

Public Interface IModbus
    Inherits ISensor

    ReadOnly Property IsReading() As Boolean

    ''' <summary>
    ''' Parameters can be replaced as a whole, while Readings can only be read; both collections
    ''' raise change notifications.
    ''' </summary>
    Property Parameters As ObjectModel.ObservableCollection(Of Modbus.Parameter)
    ReadOnly Property Readings As ObjectModel.ObservableCollection(Of Modbus.Reading)

End Interface

Public Interface ICommunicationHub
    Sub Open()
    Sub Close()
    Sub Discard()

    ''' <summary>
    ''' ReadByte returns Integer, not Byte.
    ''' </summary>
    Function ReadByte() As Integer
    Function ReadLine() As String
    Function ReadTo(ByVal value As String) As String
    Function ReadToEnd() As String

    ''' <summary>
    ''' Writes count bytes from buffer, starting at offset.
    ''' </summary>
    Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)

    ReadOnly Property Available() As Boolean
    Property BaudRate() As Integer
    ReadOnly Property IsOpen() As Boolean
    Property ReadTimeout() As Integer
    Property WriteTimeout() As Integer

End Interface
#End Region
