Imports System.Windows.Threading
Imports System.Xml

''' <summary>
''' A Keller Series 30/40 pressure transmitter on an RS485 hub (bus addresses 1 to 250; any
''' other address is refused as -1). Reads pressure (bar) and temperature (degrees C) and keeps
''' the surface reference that depths are measured from.
''' </summary>
Public Class Depthmeter
    Inherits SensorDevice
    Implements IDepthmeter

    Public Event NewMaxReading As EventHandler Implements IDepthmeter.NewMaxReading
    Public Event NewReference As EventHandler Implements IDepthmeter.NewReference

    ReadOnly Property Pressure As Double = Double.NaN Implements IDepthmeter.Pressure
    ''' <summary>
    ''' Change of pressure between the last two readings, in bar per second.
    ''' </summary>
    ReadOnly Property PressureVariation As Double Implements IDepthmeter.PressureVariation
    ReadOnly Property Temperature As Double = Double.NaN Implements IDepthmeter.Temperature
    ReadOnly Property SurfaceReferenceTimeStamp As Date Implements IDepthmeter.SurfaceReferenceTimeStamp
    ''' <summary>
    ''' Highest pressure read since the surface reference was last taken.
    ''' </summary>
    ReadOnly Property MaxPressure As Double = Double.NaN

    Private _surfacereference As Double = Double.NaN
    ''' <summary>
    ''' Setting it stamps the time and raises NewReference.
    ''' </summary>
    Property SurfaceReference As Double Implements IDepthmeter.SurfaceReference
        Get
            Return _surfacereference
        End Get
        Set(value As Double)
            _surfacereference = value
            _SurfaceReferenceTimeStamp = Now
            _MaxPressure = Double.NaN
            RaiseEvent NewReference(Me, EventArgs.Empty)
        End Set
    End Property

    Private takereference As Boolean = False

    Private ReadOnly Property Reading As Boolean Implements IDepthmeter.IsReading
        Get
            Return IsReading
        End Get
    End Property

    Friend Sub New(node As XmlNode)
        MyBase.New(SensorTypes.Keller, -1, Nothing, "")
        LoadFromXmlNode(node)
    End Sub

    Friend Sub New(address As Integer, Optional name As String = "")
        MyBase.New(SensorTypes.Keller, If(address >= 1 AndAlso address <= 250, address, -1), Nothing, name)
    End Sub

    ''' <summary>
    ''' Arms the next reading to become the surface reference; a second call before that
    ''' reading disarms it.
    ''' </summary>
    Public Sub ToggleReferenceReading() Implements IDepthmeter.ToggleReferenceReading
        takereference = Not takereference
    End Sub

    Protected Overrides Function ReadFromHub() As Boolean
        Dim p = Master.Keller_ReadChannel(Address, 1)
        Dim t = Master.Keller_ReadChannel(Address, 4)
        Apply(p, t)
        Return True
    End Function

    ''' <summary>
    ''' Takes one reading: variation, reference when armed, and the maximum.
    ''' </summary>
    Protected Sub Apply(p As Double, t As Double)
        Dim seconds = (Now - ReadingTimeStamp).TotalSeconds
        _PressureVariation = If(Double.IsNaN(Pressure) OrElse seconds <= 0, 0, (p - Pressure) / seconds)
        _Pressure = p
        _Temperature = t
        If takereference Then
            takereference = False
            SurfaceReference = p
        End If
        If Double.IsNaN(MaxPressure) OrElse p > MaxPressure Then
            _MaxPressure = p
            RaiseEvent NewMaxReading(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub WriteSettings(xmlDoc As XmlDocument, node As XmlElement)
        AppendChild(xmlDoc, node, SurfaceReference, "SurfaceReference")
        AppendChild(xmlDoc, node, SurfaceReferenceTimeStamp, "SurfaceReferenceTimeStamp")
    End Sub

    Protected Overrides Sub ReadSettings(node As XmlNode)
        _surfacereference = LoadElement_Double(node, "SurfaceReference", Double.NaN)
        _SurfaceReferenceTimeStamp = LoadElement_Date(node, "SurfaceReferenceTimeStamp", Nothing)
    End Sub
End Class

''' <summary>
''' A depth meter for demonstrations on the reserved addresses: a slow dive to about 20 m and
''' back, one reading a second on the given dispatcher, until Close.
''' </summary>
Public Class DepthmeterSimulation
    Inherits Depthmeter

    Private WithEvents ticker As DispatcherTimer
    Private ReadOnly started As Date = Now

    Friend Sub New(d As Dispatcher, address As Integer, Optional name As String = "")
        MyBase.New(1, name)
        SetAddress(address)
        ticker = New DispatcherTimer(TimeSpan.FromSeconds(1), DispatcherPriority.Normal, AddressOf Tick, d)
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim depth = 10 * (1 - Math.Cos((Now - started).TotalSeconds * Math.PI / 600))
        Apply(1.013 + depth / 10, 20 - depth / 2)
        ReadingDone()
    End Sub

    Public Overrides Function ReadDataAsync() As Task
        Return Task.FromResult(0)
    End Function

    Public Sub Close()
        ticker.Stop()
    End Sub
End Class
