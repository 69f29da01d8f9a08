Imports System.Windows.Threading
Imports System.Xml

''' <summary>
''' A gas analyser with up to four readings. A Lorrotro unit is read from the network
''' broadcasts (SM_LorrotroBroadcast, matched by the address its serial number gives); any
''' other is a SatSystems analyser on an RS485 hub (addresses 1 to 254). Address 0 means
''' refused. Values are NaN until read.
''' </summary>
Public Class GasAnalyzer
    Inherits SensorDevice
    Implements IGasAnalyzer

    ReadOnly Property Value1 As Double = Double.NaN Implements IGasAnalyzer.Value1
    ReadOnly Property Unit1 As String Implements IGasAnalyzer.Unit1
    ReadOnly Property Value2 As Double = Double.NaN Implements IGasAnalyzer.Value2
    ReadOnly Property Unit2 As String Implements IGasAnalyzer.Unit2
    ReadOnly Property Value3 As Double = Double.NaN Implements IGasAnalyzer.Value3
    ReadOnly Property Unit3 As String Implements IGasAnalyzer.Unit3
    ReadOnly Property Value4 As Double = Double.NaN Implements IGasAnalyzer.Value4
    ReadOnly Property Unit4 As String Implements IGasAnalyzer.Unit4

    Private ReadOnly Property Reading As Boolean Implements IGasAnalyzer.IsReading
        Get
            Return IsReading
        End Get
    End Property

    Friend Sub New(node As XmlNode)
        MyBase.New(SensorTypes.SatSystems, 0, Nothing, "")
        LoadFromXmlNode(node)
    End Sub

    Friend Sub New(address As Integer, Optional name As String = "")
        MyBase.New(If(LorrotroData(address).HasValue, SensorTypes.Lorrotro, SensorTypes.SatSystems), If(address >= 1, address, 0), Nothing, name)
    End Sub

    ''' <summary>
    ''' The live broadcast of the Lorrotro unit with this address, if any.
    ''' </summary>
    Private Shared Function LorrotroData(address As Integer) As GasAnalyzer_Data?
        SyncLock SM_LorrotroBroadcast.ReadingsLock
            For Each gad In SM_LorrotroBroadcast.Readings.Values
                If gad.Address = address Then Return gad
            Next
        End SyncLock
        Return Nothing
    End Function

    Protected Overrides Function ReadFromHub() As Boolean
        Dim data As GasAnalyzer_Data
        If Type = SensorTypes.Lorrotro Then
            Dim gad = LorrotroData(Address)
            If Not gad.HasValue Then Return False
            data = gad.Value
        Else
            data = Master.SatSystems_Read(Address)
        End If
        Apply(data)
        Return True
    End Function

    Friend Sub Apply(data As GasAnalyzer_Data)
        _Value1 = If(data.Unit1 Is Nothing, Double.NaN, data.Value1) : _Unit1 = data.Unit1
        _Value2 = If(data.Unit2 Is Nothing, Double.NaN, data.Value2) : _Unit2 = data.Unit2
        _Value3 = If(data.Unit3 Is Nothing, Double.NaN, data.Value3) : _Unit3 = data.Unit3
        _Value4 = If(data.Unit4 Is Nothing, Double.NaN, data.Value4) : _Unit4 = data.Unit4
    End Sub
End Class

''' <summary>
''' A gas analyser for demonstrations on the reserved addresses: oxygen and carbon dioxide
''' drifting slowly, one reading a second on the given dispatcher, until Close.
''' </summary>
Public Class GasAnalyzerSimulation
    Inherits GasAnalyzer

    Private ReadOnly ticker As DispatcherTimer
    Private ReadOnly started As Date = Now

    Friend Sub New(d As Dispatcher, address As Integer, Optional name As String = "")
        MyBase.New(1, name)
        SetAddress(address)
        ticker = New DispatcherTimer(TimeSpan.FromSeconds(1), DispatcherPriority.Normal, AddressOf Tick, d)
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim phase = (Now - started).TotalSeconds * Math.PI / 300
        Apply(New GasAnalyzer_Data With {.Value1 = 20.9 + 0.3 * Math.Sin(phase), .Unit1 = "% O2", .Value2 = 400 + 50 * Math.Cos(phase), .Unit2 = "ppm CO2"})
        ReadingDone()
    End Sub

    Public Overrides Function ReadDataAsync() As Task
        Return Task.FromResult(0)
    End Function

    Public Sub Close()
        ticker.Stop()
    End Sub
End Class
