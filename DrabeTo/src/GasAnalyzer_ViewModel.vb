' Adapts an IGasAnalyzer sensor to the ISensor_ViewModel contract so a view can bind to its name,
' status and up to four readings. The constructor rejects a null sensor, caches its address as
' text, and subscribes to the sensor's NewReading and NewStatus events. The handlers only raise
' PropertyChanged, and the bound getters then read fresh values from the sensor. Disconnect
' removes the same handlers, which otherwise keep this object attached to the sensor. Readings
' show a "not available" resource text whenever the sensor status is not Active.
Imports System.ComponentModel
Imports System.Windows.Input
Imports SensorsLibrary

Public Class GasAnalyzer_ViewModel
    Inherits SelectableObject_ViewModel
    Implements ISensor_ViewModel

#Region "DECLARATIONS"

    ''' <summary>
    ''' Captured once in the constructor, so later changes to the sensor's Address are not
    ''' reflected.
    ''' </summary>
    Private _DeviceAddress As String
    Private _GasAnalyzer As IGasAnalyzer
#End Region

#Region "CONSTRUCTOR"
    ''' <summary>
    ''' Constructor for the GasAnalyzer_ViewModel class
    ''' </summary>
    ''' <param name="gasanalyzer">the IGasAnalyzer sensor to be used by this viewmodel</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef gasanalyzer As IGasAnalyzer)
        ' check the sensor is valid
        If gasanalyzer Is Nothing Then Throw New Exception

        ' make the sensor accessible through the GasAnalyzer property
        _GasAnalyzer = gasanalyzer

        ' cache the address
        _DeviceAddress = gasanalyzer.Address.ToString

        ' subscribe to the sensor events
        AddHandler gasanalyzer.NewReading, AddressOf Handle_NewReading
        ' The constructor attaches the two handlers, and Disconnect must detach both of them with
        ' the same AddressOf targets.
        AddHandler gasanalyzer.NewStatus, AddressOf Handle_NewStatus
    End Sub

#End Region

#Region " PROPERTIES"

    ''' <summary>
    ''' Gets the sensor of this deco gas analyzer
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GasAnalyzer() As IGasAnalyzer
        Get
            Return _GasAnalyzer
        End Get
    End Property

    Public ReadOnly Property IsActive As Boolean
        Get
            ' Any status other than DeviceStatus.Active counts as inactive, and this switches
            ' every reading to the NA text.
            If Me.GasAnalyzer.Status = DeviceStatus.Active Then Return True Else Return False
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the cached address, and values assigned to this property are discarded.
    ''' </summary>
    Public Property DeviceAddress As String Implements ISensor_ViewModel.DeviceAddress
        Get
            Return _DeviceAddress
        End Get

        Set(value As String)
        End Set
    End Property

    Public Property DeviceName As String Implements ISensor_ViewModel.DeviceName
        Get
            Return GasAnalyzer.DeviceName
        End Get
        Set(value As String)
            ' The name is stored on the sensor object itself, so every view of the same sensor
            ' sees the change.
            GasAnalyzer.DeviceName = value
            NotifyPropertyChanged(NameOf(Me.DeviceName))
        End Set
    End Property

    Public ReadOnly Property Status As String Implements ISensor_ViewModel.Status
        Get
            Return GasAnalyzer.Status.ToString
        End Get
    End Property

    Public ReadOnly Property Reading1 As String Implements ISensor_ViewModel.Reading1
        Get
            ' Order matters here: the inactive check runs first, so an inactive sensor shows the
            ' NA text even when its value is NaN. An active sensor with a NaN value returns
            ' Nothing, which a binding shows as blank. Otherwise the value is formatted by
            ' StringUtilities.DoubleTS with the argument 4.
            If Not Me.IsActive Then Return My.Resources.LL_NA
            If Double.IsNaN(Me.GasAnalyzer.Value1) Then Return Nothing
            Return StringUtilities.DoubleTS(Me.GasAnalyzer.Value1, 4)
        End Get
    End Property

    Public ReadOnly Property Unit1 As String Implements ISensor_ViewModel.Unit1
        Get
            Return Me.GasAnalyzer.Unit1
        End Get
    End Property

    Public ReadOnly Property Reading2 As String Implements ISensor_ViewModel.Reading2
        Get
            If Not Me.IsActive Then Return My.Resources.LL_NA
            If Double.IsNaN(Me.GasAnalyzer.Value2) Then Return Nothing
            Return StringUtilities.DoubleTS(Me.GasAnalyzer.Value2, 4)
        End Get
    End Property

    Public ReadOnly Property Unit2 As String Implements ISensor_ViewModel.Unit2
        Get
            Return Me.GasAnalyzer.Unit2
        End Get
    End Property

    ''' <summary>
    ''' Reading3, Unit3, Reading4 and Unit4 are not part of ISensor_ViewModel, so only views bound
    ''' directly to this class can reach them.
    ''' </summary>
    Public ReadOnly Property Reading3 As String
        Get
            If Not Me.IsActive Then Return My.Resources.LL_NA
            If Double.IsNaN(Me.GasAnalyzer.Value3) Then Return Nothing
            Return StringUtilities.DoubleTS(Me.GasAnalyzer.Value3, 4)
        End Get
    End Property

    Public ReadOnly Property Unit3 As String
        Get
            Return Me.GasAnalyzer.Unit3
        End Get
    End Property

    Public ReadOnly Property Reading4 As String
        Get
            If Not Me.IsActive Then Return My.Resources.LL_NA
            If Double.IsNaN(Me.GasAnalyzer.Value4) Then Return Nothing
            Return StringUtilities.DoubleTS(Me.GasAnalyzer.Value4, 4)
        End Get
    End Property

    Public ReadOnly Property Unit4 As String
        Get
            Return Me.GasAnalyzer.Unit4
        End Get
    End Property

    ''' <summary>
    ''' The sensor is reported as differential unconditionally.
    ''' </summary>
    Public ReadOnly Property Differential As Boolean Implements ISensor_ViewModel.Differential
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Repeats Reading1, with the same NA and NaN rules, so consumers of the interface see the
    ''' first channel as the resulting data.
    ''' </summary>
    Public ReadOnly Property ResultingData As String Implements ISensor_ViewModel.ResultingData
        Get
            If Not Me.IsActive Then Return My.Resources.LL_NA
            If Double.IsNaN(GasAnalyzer.Value1) Then Return Nothing
            Return StringUtilities.DoubleTS(GasAnalyzer.Value1, 4)

        End Get
    End Property

    ''' <summary>
    ''' No unit is given here; the first channel's unit is exposed through Unit1.
    ''' </summary>
    Public ReadOnly Property ResultingDataUnit As String Implements ISensor_ViewModel.ResultingDataUnit
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property SetReferenceCommand As ICommand Implements ISensor_ViewModel.SetReferenceCommand
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ReferenceReading As String Implements ISensor_ViewModel.ReferenceReading
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ReferenceReadingTimeStamp As String Implements ISensor_ViewModel.ReferenceReadingTimeStamp
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property DifferentialReading As String Implements ISensor_ViewModel.DifferentialReading
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region

#Region "METHODS"

    ''' <summary>
    ''' Event handler. Handles the NewReading event fired by Sensor.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Handle_NewReading(sender As Object, e As EventArgs)

        ' Every reading and unit is re-announced on each event because the getters compute from
        ' the sensor instead of storing copies. The bound view therefore re-reads all eight values
        ' plus the resulting data.
        Me.NotifyPropertyChanged(NameOf(Me.Reading1))
        Me.NotifyPropertyChanged(NameOf(Me.Unit1))
        Me.NotifyPropertyChanged(NameOf(Me.Reading2))
        Me.NotifyPropertyChanged(NameOf(Me.Unit2))

        Me.NotifyPropertyChanged(NameOf(Me.Reading3))
        Me.NotifyPropertyChanged(NameOf(Me.Unit3))
        Me.NotifyPropertyChanged(NameOf(Me.Reading4))
        Me.NotifyPropertyChanged(NameOf(Me.Unit4))

        Me.NotifyPropertyChanged(NameOf(Me.ResultingData)) 'Standard requirement for watchdogs
        Me.NotifyPropertyChanged(NameOf(Me.ResultingDataUnit)) 'Standard requirement for watchdogs
    End Sub

    ''' <summary>
    ''' Event handler. Handles the NewStatus event fired by Sensor.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Handle_NewStatus(sender As Object, e As EventArgs)
        ' Status and IsActive both derive from GasAnalyzer.Status, so both are announced before
        ' the readings are refreshed.
        NotifyPropertyChanged(NameOf(Me.Status))
        NotifyPropertyChanged(NameOf(Me.IsActive))
        ' The readings show LL_NA while inactive.
        Handle_NewReading(sender, e)
    End Sub

    ''' <summary>
    ''' 'Unsubscribes from events
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Disconnect()

        If GasAnalyzer IsNot Nothing Then
            ' These use the same AddressOf targets as the constructor, so the delegates compare
            ' equal and are actually removed.
            RemoveHandler GasAnalyzer.NewReading, AddressOf Handle_NewReading
            RemoveHandler GasAnalyzer.NewStatus, AddressOf Handle_NewStatus
        End If

    End Sub

#End Region

End Class
