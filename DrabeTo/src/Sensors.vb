Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports DecoLibrary
Imports SensorsLibrary
Imports SM = SensorsLibrary.SensorModule
Imports LS = LicenseLibrary.LicenseModule

''' <summary>
''' The view models of the sensors the service holds, made once from its lists and shared by the
''' sensors pages. The depth meters' list is handed to Depthmeters, where Config sets their unit.
''' </summary>
Public Module DS

    ''' <summary>
    ''' Each backing list starts as Nothing and is filled on the first read of its DS_ property,
    ''' then kept for the module's life. After that, the pages' Add and RemoveItem are the only code
    ''' shown that changes these lists. A sensor the service gains by another route does not appear
    ''' until something adds its view model.
    ''' </summary>
    Private _depthmeters As ObservableCollection(Of Depthmeter_ViewModel)
    Private _gasanalyzers As ObservableCollection(Of GasAnalyzer_ViewModel)
    Private _modbus As ObservableCollection(Of Modbus_ViewModel)
    Private _positioningdevices As ObservableCollection(Of PositioningDevice_ViewModel)
    Private _sensorhubs As ObservableCollection(Of SensorHub_ViewModel)
    Private _thicknessgauges As ObservableCollection(Of ThicknessGauge_ViewModel)

    Public ReadOnly Property DS_Depthmeters As ObservableCollection(Of Depthmeter_ViewModel)
        Get
            ' The collection is built from SM.SM_Depthmeters on the first read only. The same
            ' instance is handed to Depthmeters at that moment, so later Add and RemoveItem calls
            ' change the list Depthmeters holds as well.
            If _depthmeters Is Nothing Then
                _depthmeters = New ObservableCollection(Of Depthmeter_ViewModel)(SM.SM_Depthmeters.Select(Function(d) New Depthmeter_ViewModel(d)))
                Depthmeters = _depthmeters
            End If
            Return _depthmeters
        End Get
    End Property

    Public ReadOnly Property DS_GasAnalyzers As ObservableCollection(Of GasAnalyzer_ViewModel)
        Get
            ' This follows the same lazy pattern as the depth meters, without a second owner. The
            ' gas analysers page reads this list and is the one that changes it.
            If _gasanalyzers Is Nothing Then _gasanalyzers = New ObservableCollection(Of GasAnalyzer_ViewModel)(SM.SM_GasAnalyzers.Select(Function(g) New GasAnalyzer_ViewModel(g)))
            Return _gasanalyzers
        End Get
    End Property

    Public ReadOnly Property DS_Modbus As ObservableCollection(Of Modbus_ViewModel)
        Get
            ' The Modbus list is built once from SM.SM_Modbus. No page in this file adds to it or
            ' removes from it.
            If _modbus Is Nothing Then _modbus = New ObservableCollection(Of Modbus_ViewModel)(SM.SM_Modbus.Select(Function(m) New Modbus_ViewModel(m)))
            Return _modbus
        End Get
    End Property

    Public ReadOnly Property DS_PositioningDevices As ObservableCollection(Of PositioningDevice_ViewModel)
        Get
            ' This is built from SM.SM_PositioningDevices on first read, one view model per
            ' device, in the service's order.
            If _positioningdevices Is Nothing Then _positioningdevices = New ObservableCollection(Of PositioningDevice_ViewModel)(SM.SM_PositioningDevices.Select(Function(p) New PositioningDevice_ViewModel(p)))
            Return _positioningdevices
        End Get
    End Property

    Public ReadOnly Property DS_SensorHubs As ObservableCollection(Of SensorHub_ViewModel)
        Get
            ' The sensor hub list is read by the virtual ports page, which adds and removes hubs
            ' through it.
            If _sensorhubs Is Nothing Then _sensorhubs = New ObservableCollection(Of SensorHub_ViewModel)(SM.SM_SensorHubs.Select(Function(h) New SensorHub_ViewModel(h)))
            Return _sensorhubs
        End Get
    End Property

    Public ReadOnly Property DS_ThicknessGauges As ObservableCollection(Of ThicknessGauge_ViewModel)
        Get
            ' This is built on first read from the gauges the service holds. The thickness gauges
            ' page changes it afterwards.
            If _thicknessgauges Is Nothing Then _thicknessgauges = New ObservableCollection(Of ThicknessGauge_ViewModel)(SM.SM_ThicknessGauges.Select(Function(t) New ThicknessGauge_ViewModel(t)))
            Return _thicknessgauges
        End Get
    End Property

End Module

''' <summary>
''' The texts of the Modbus page: the language strings, and the page's own messages.
''' </summary>
Public Module Tx

    ''' <summary>
    ''' Strings is fetched from the live settings on every read, so a change of language shows the
    ''' next time a text is read through Tx.
    ''' </summary>
    Public ReadOnly Property Strings As ILanguageStrings
        Get
            Return A.AppState.GetAPP_Settings.Strings
        End Get
    End Property

    ''' <summary>
    ''' The auto-property initializers below run once, when the module is first used. The resource
    ''' texts are then kept, unlike Strings, which is looked up each time.
    ''' </summary>
    Public ReadOnly Property Modbus_Input_Id As String = My.Resources.Modbus_Input_Id
    Public ReadOnly Property Modbus_New_Defaultname As String = My.Resources.Modbus_New_Defaultname
    Public ReadOnly Property MSG_DeviceAddressAlreadyExist As String = My.Resources.MSG_DeviceAddressAlreadyExist
    Public ReadOnly Property MSG_NoGoodAddress As String = My.Resources.MSG_NoGoodAddress
    Public ReadOnly Property MSG_DoYouWantToDeleteModbus1 As String = My.Resources.MSG_DoYouWantToDeleteModbus1
    Public ReadOnly Property MSG_DoYouWantToDeleteModbus2 As String = My.Resources.MSG_DoYouWantToDeleteModbus2
    Public ReadOnly Property MSG_DoYouWantToDeleteAllModbus As String = My.Resources.MSG_DoYouWantToDeleteAllModbus
    Public ReadOnly Property MSG_ModbusFound As String = My.Resources.MSG_ModbusFound
    Public ReadOnly Property MSG_NoDevice As String = My.Resources.MSG_NoDevice
    Public ReadOnly Property MSG_UnsaveModificationInModbus As String = My.Resources.MSG_UnsaveModificationInModbus

End Module

''' <summary>
''' The settings and texts the sensor view models show readings with: the live settings, and the
''' units and formats of the readings.
''' </summary>
Public Module LocalStrings

    ''' <summary>
    ''' Every LocalStrings property that goes through Settings asks A.AppState for the current
    ''' Config each time. No value from the settings is stored in this module.
    ''' </summary>
    Private ReadOnly Property Settings As Config
        Get
            Return A.AppState.GetAPP_Settings
        End Get
    End Property

    Public ReadOnly Property Strings As ILanguageStrings
        Get
            Return Settings.Strings
        End Get
    End Property
    Public ReadOnly Property DateFormat As String
        Get
            Return Settings.DateFormat
        End Get
    End Property
    Public ReadOnly Property TimeFormat As String
        Get
            Return Settings.TimeFormat
        End Get
    End Property
    Public ReadOnly Property DefaultDepthUnit As DepthUnit
        Get
            Return Settings.DefaultDepthUnit
        End Get
    End Property
    ''' <summary>
    ''' Minutes after which a surface reference counts as old.
    ''' </summary>
    Public ReadOnly Property ReferenceWarningValue As Integer
        Get
            ' This is passed through as the integer the settings hold. The comparison against a
            ' reference's age happens wherever this value is read.
            Return Settings.ReferenceWarningValue
        End Get
    End Property
    Public ReadOnly Property SecondaryDarkColor As System.Windows.Media.Color
        Get
            Return Settings.SecondaryDarkColor
        End Get
    End Property

    ''' <summary>
    ''' This placeholder is what ThicknessGauge_ViewModel and WndSetDmReference_ViewModel show when
    ''' there is no number to display.
    ''' </summary>
    Public ReadOnly Property PlaceholderString As String = My.Resources.PlaceholderString
    Public ReadOnly Property UM_Pressure_Bar As String = My.Resources.UM_Pressure_Bar
    Public ReadOnly Property UM_Degrees_Celsius As String = My.Resources.UM_Degrees_Celsius
    ''' <summary>
    ''' Put around a depth unit's name.
    ''' </summary>
    Public ReadOnly Property BeforeDepthUm As String = My.Resources.BeforeDepthUm
    Public ReadOnly Property AfterDepthUm As String = My.Resources.AfterDepthUm
    Public ReadOnly Property Deco_Gas_Realtime As String = My.Resources.Deco_Gas_Realtime
    ''' <summary>
    ''' This is a .NET numeric format string with one decimal place. For example, 3.14159 formats as
    ''' "3.1" and 2 as "2.0".
    ''' </summary>
    Public Const DefaultUIDoublePrecision As String = "0.0"
    Public ReadOnly Property None As String = String.Empty

End Module

Namespace My
    ''' <summary>
    ''' Folders of the program's data.
    ''' </summary>
    Public Module Paths
        ''' <summary>
        ''' Root of the map tiles (Maps\Zoom\z\x\y.jpg).
        ''' </summary>
        Public ReadOnly Property Maps As String = IO.Path.Combine(DataDirectoryPath, "Maps")
    End Module
End Namespace

''' <summary>
''' The sensors menu: a page for each kind of sensor, and one for the hubs they are reached on.
''' </summary>
Public Class SensorsMenu_ViewModel
    Inherits AxMenuVM

    Public Overrides ReadOnly Property PageName As String
        Get
            ' The menu title comes from the language strings, read at each access.
            Return Tx.Strings.Sensors_Menu_Title
        End Get
    End Property

    Public Sub New()
        ' The menu is created with Nothing passed to the base constructor, and its pages are
        ' filled in right after.
        MyBase.New(Nothing)
        Pages.Add(New SensorsPage_Depthmeters_ViewModel(Me))
        Pages.Add(New SensorsPage_GasAnalyzers_ViewModel(Me))
        Pages.Add(New SensorsPage_PositioningDevice_ViewModel(Me))
        Pages.Add(New SensorsPage_ThicknessGauges_ViewModel(Me))
        Pages.Add(New SensorsPage_Modbus_ViewModel(Me))
        Pages.Add(New SensorsPage_VirtualPorts_ViewModel(Me))
        ' The first page added, depth meters, is made current on the field directly. Reordering
        ' the Pages.Add lines changes which page the menu opens on.
        _currentpage = Pages(0)
    End Sub
End Class

''' <summary>
''' A sensors page: the list of one kind of sensor, with Add (asks for the address) and Remove.
''' </summary>
Public MustInherit Class SensorsListPage_ViewModel
    Inherits AxPageVM

    ''' <summary>
    ''' Items is typed as IEnumerable so each subclass can return its own typed collection from DS.
    ''' </summary>
    Public MustOverride ReadOnly Property Items As IEnumerable
    ''' <summary>
    ''' The view sets SelectedItem. RemoveCommand reads it at the moment the command runs.
    ''' </summary>
    Public Property SelectedItem As Object

    Public ReadOnly Property AddCommand As ICommand = New SimpleCommand(Sub(x) AddItem())
    ''' <summary>
    ''' With nothing selected, the command does nothing. The selected item is passed on as Object,
    ''' and each subclass casts it to its own view model type.
    ''' </summary>
    Public ReadOnly Property RemoveCommand As ICommand = New SimpleCommand(Sub(x) If SelectedItem IsNot Nothing Then RemoveItem(SelectedItem))

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Protected Overridable Sub AddItem()
        ' The Modbus_Input_Id text is the prompt for every page that keeps this base AddItem.
        Dim wnd As New Wnd_UserInput(Tx.Modbus_Input_Id, String.Empty, App.MainMenu, False)
        wnd.ShowDialog()
        ' Nothing happens unless the user chose Apply and typed something besides blanks. The text
        ' is trimmed before Add, so "  12 " reaches Add as "12". A False return from Add shows the
        ' bad-address message.
        If wnd.Result = MbResult.Apply AndAlso Not String.IsNullOrWhiteSpace(wnd.OutputText) Then
            If Not Add(wnd.OutputText.Trim) Then Call New Wnd_MsgBox(Tx.MSG_NoGoodAddress, MbButtons.Ok, App.MainMenu, False).ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Adds the sensor at this address (or port) to the service and the list; False when refused.
    ''' </summary>
    Friend MustOverride Function Add(address As String) As Boolean
    Friend MustOverride Sub RemoveItem(item As Object)

    Friend Overrides Sub UpdatePage()
        ' This only raises a change for Items, so the view re-reads the same cached DS collection;
        ' the list is not rebuilt from the service.
        NotifyPropertyChanged(NameOf(Items))
    End Sub
End Class

Public Class SensorsPage_Depthmeters_ViewModel
    Inherits SensorsListPage_ViewModel

    Public Overrides ReadOnly Property PageName As String
        Get
            Return Tx.Strings.Sensors_Depthmeters_Pagename
        End Get
    End Property
    Public Overrides ReadOnly Property Items As IEnumerable
        Get
            Return DS.DS_Depthmeters
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Friend Overrides Function Add(address As String) As Boolean
        Dim a As Integer
        ' The address must parse as an Integer. "12" becomes 12, while "12a" or "" returns False
        ' before the service is called.
        If Not Integer.TryParse(address, a) Then Return False
        Dim dm = SM.SM_AddDepthmeter(a)
        ' Nothing from SM_AddDepthmeter means the service refused the address.
        If dm Is Nothing Then Return False
        ' The check compares references. When the service returns a meter that already has a view
        ' model, no second one is added, and True is still returned.
        If Not DS.DS_Depthmeters.Any(Function(d) d.DepthMeter Is dm) Then DS.DS_Depthmeters.Add(New Depthmeter_ViewModel(dm))
        Return True
    End Function

    Friend Overrides Sub RemoveItem(item As Object)
        Dim vm As Depthmeter_ViewModel = item
        ' The meter is removed from the service first, then its handlers are cleared, then it
        ' leaves the list. Depth meters use ClearEvents, where the other pages call Disconnect.
        SM.SM_RemoveDepthmeter(vm.DepthMeter)
        vm.ClearEvents()
        DS.DS_Depthmeters.Remove(vm)
    End Sub
End Class

''' <summary>
''' Locked unless the licence has a gas analyser option (SatSystems or Lorrotro).
''' </summary>
Public Class SensorsPage_GasAnalyzers_ViewModel
    Inherits SensorsListPage_ViewModel

    Public Overrides ReadOnly Property PageName As String
        Get
            Return Tx.Strings.Sensors_GasAnalyzers_Pagename
        End Get
    End Property
    Public Overrides ReadOnly Property PageIsLocked As Boolean
        Get
            ' Either option unlocks the page. The check is made on each read, so after
            ' AddLicense_Action stores a licence the page unlocks the next time PageIsLocked is
            ' read.
            Return Not (LS.LM_Unlocked_SatSystems OrElse LS.LM_Unlocked_Lorrotro)
        End Get
    End Property
    Public Overrides ReadOnly Property Items As IEnumerable
        Get
            Return DS.DS_GasAnalyzers
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Friend Overrides Function Add(address As String) As Boolean
        Dim a As Integer
        ' This uses the same parsing as depth meters: an integer address, or False without
        ' touching the service.
        If Not Integer.TryParse(address, a) Then Return False
        Dim ga = SM.SM_AddGasAnalyzer(a)
        If ga Is Nothing Then Return False
        ' An analyser the service already returned once keeps its single view model.
        If Not DS.DS_GasAnalyzers.Any(Function(g) g.GasAnalyzer Is ga) Then DS.DS_GasAnalyzers.Add(New GasAnalyzer_ViewModel(ga))
        Return True
    End Function

    Friend Overrides Sub RemoveItem(item As Object)
        Dim vm As GasAnalyzer_ViewModel = item
        SM.SM_RemoveGasAnalyzer(vm.GasAnalyzer)
        ' Disconnect detaches the view model from the device's events after the service has
        ' dropped the device.
        vm.Disconnect()
        DS.DS_GasAnalyzers.Remove(vm)
    End Sub
End Class

''' <summary>
''' GPS receivers, added by the port (or "address:port" hub) they talk on. Locked without the GPS option.
''' </summary>
Public Class SensorsPage_PositioningDevice_ViewModel
    Inherits SensorsListPage_ViewModel

    Public Overrides ReadOnly Property PageName As String
        Get
            Return Tx.Strings.Sensors_PositioningDevice_Pagename
        End Get
    End Property
    Public Overrides ReadOnly Property PageIsLocked As Boolean
        Get
            Return Not LS.LM_Unlocked_GPS
        End Get
    End Property
    Public Overrides ReadOnly Property Items As IEnumerable
        Get
            Return DS.DS_PositioningDevices
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Friend Overrides Function Add(address As String) As Boolean
        ' The text goes to the service as typed, with no parsing here. SM_AddPositioningDevice
        ' decides whether the address is acceptable.
        Dim pd = SM.SM_AddPositioningDevice(address)
        If pd Is Nothing Then Return False
        ' This applies the same reference check, so a device returned twice is listed once.
        If Not DS.DS_PositioningDevices.Any(Function(p) p.PositioningDevice Is pd) Then DS.DS_PositioningDevices.Add(New PositioningDevice_ViewModel(pd))
        Return True
    End Function

    Friend Overrides Sub RemoveItem(item As Object)
        Dim vm As PositioningDevice_ViewModel = item
        SM.SM_RemovePositioningDevice(vm.PositioningDevice)
        vm.Disconnect()
        DS.DS_PositioningDevices.Remove(vm)
    End Sub
End Class

''' <summary>
''' Thickness gauges (they have no address: Add takes any). Locked without the Cygnus option.
''' </summary>
Public Class SensorsPage_ThicknessGauges_ViewModel
    Inherits SensorsListPage_ViewModel

    Public Overrides ReadOnly Property PageName As String
        Get
            Return Tx.Strings.Sensors_ThicknessGauges_Pagename
        End Get
    End Property
    Public Overrides ReadOnly Property PageIsLocked As Boolean
        Get
            Return Not LS.LM_Unlocked_Cygnus
        End Get
    End Property
    Public Overrides ReadOnly Property Items As IEnumerable
        Get
            Return DS.DS_ThicknessGauges
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Protected Overrides Sub AddItem()
        ' This skips the address dialog entirely: one click adds one gauge.
        Add(String.Empty)
    End Sub

    Friend Overrides Function Add(address As String) As Boolean
        ' The address argument is ignored, and -1 is passed whatever it holds.
        Dim tg = SM.SM_AddThicknessGauge(-1)
        If tg Is Nothing Then Return False
        If Not DS.DS_ThicknessGauges.Any(Function(t) t.Gauge Is tg) Then DS.DS_ThicknessGauges.Add(New ThicknessGauge_ViewModel(tg))
        Return True
    End Function

    Friend Overrides Sub RemoveItem(item As Object)
        Dim vm As ThicknessGauge_ViewModel = item
        SM.SM_RemoveThicknessGauge(vm.Gauge)
        ' Disconnect here removes the single handler that serves both of the gauge's events.
        vm.Disconnect()
        DS.DS_ThicknessGauges.Remove(vm)
    End Sub
End Class

''' <summary>
''' The network hubs (serial device servers), added by address and port.
''' </summary>
Public Class SensorsPage_VirtualPorts_ViewModel
    Inherits SensorsListPage_ViewModel

    Public Overrides ReadOnly Property PageName As String
        Get
            Return Tx.Strings.Sensors_VirtualPorts_Pagename
        End Get
    End Property
    Public Overrides ReadOnly Property Items As IEnumerable
        Get
            Return DS.DS_SensorHubs
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Protected Overrides Sub AddItem()
        ' This asks for an IP address and port in its own window rather than the base text prompt.
        Dim wnd As New Wnd_NewIP(Tx.Strings.Sensors_VirtualPorts_Pagename, True, App.MainMenu)
        wnd.ShowDialog()
        ' Add's result is not checked here, so a refused address shows no message, unlike the base
        ' AddItem.
        If wnd.Result = MbResult.Apply Then Add(wnd.OutputIP)
    End Sub

    ''' <summary>
    ''' address is "a.b.c.d:port".
    ''' </summary>
    Friend Overrides Function Add(address As String) As Boolean
        Dim parts = address.Split(":"c)
        Dim port As Integer
        If parts.Length <> 2 OrElse Not Integer.TryParse(parts(1), port) Then Return False
        Dim sh = SM.SM_AddSensorHub(parts(0), port)
        ' This uses the same reference check as the other pages, so a hub the service hands back
        ' again is not listed twice.
        If Not DS.DS_SensorHubs.Any(Function(h) h.SensorHub Is sh) Then DS.DS_SensorHubs.Add(New SensorHub_ViewModel(sh))
        Return True
    End Function

    Friend Overrides Sub RemoveItem(item As Object)
        Dim vm As SensorHub_ViewModel = item
        ' Hubs are removed from the service by PortName, not by the hub object.
        SM.SM_RemoveSensorHub(vm.PortName)
        DS.DS_SensorHubs.Remove(vm)
    End Sub
End Class

''' <summary>
''' One Modbus device on the Modbus page: its name, address, state and readings.
''' </summary>
Public Class Modbus_ViewModel
    Inherits SelectableObject_ViewModel

    ''' <summary>
    ''' This is set once in the constructor through the auto-property's backing field _Modbus.
    ''' </summary>
    Public ReadOnly Property Modbus As IModbus
    ''' <summary>
    ''' Set when the device's name or parameters were changed and not yet saved.
    ''' </summary>
    Public Property IsModified As Boolean

    Public Sub New(md As IModbus)
        _Modbus = md
        ' The device's events keep a reference to this view model until Disconnect removes the
        ' handlers, so a view model dropped without Disconnect keeps being notified.
        AddHandler md.NewReading, AddressOf Handle_NewReading
        AddHandler md.NewStatus, AddressOf Handle_NewStatus
    End Sub

    Public ReadOnly Property DeviceAddress As String
        Get
            Return Modbus.Address.ToString
        End Get
    End Property

    Public Property DeviceName As String
        Get
            Return Modbus.DeviceName
        End Get
        Set(value As String)
            Modbus.DeviceName = value
            NotifyPropertyChanged(NameOf(DeviceName))
        End Set
    End Property

    Public ReadOnly Property IsActive As Boolean
        Get
            Return Modbus.Status = DeviceStatus.Active
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            Return Modbus.Status.ToString
        End Get
    End Property

    ''' <summary>
    ''' "Name: value unit" for each parameter.
    ''' </summary>
    Public ReadOnly Property ReadingsText As List(Of String)
        Get
            Dim list As New List(Of String)
            Dim params = Modbus.Parameters.ToList
            Dim readings = Modbus.Readings.ToList
            ' Parameters and readings are paired by position, up to the shorter list. With 3
            ' parameters and 2 readings, only 2 lines are built.
            For i = 0 To Math.Min(params.Count, readings.Count) - 1
                ' For a parameter named "Depth" with an empty prepend, a reading of 12.5 and an
                ' append of " m", the line is "Depth: 12.5 m". The value is turned into text by &
                ' in the current culture.
                list.Add(params(i).Name & ": " & params(i).UnitPrepend & readings(i).Value & params(i).UnitAppend)
            Next
            Return list
        End Get
    End Property

    Public ReadOnly Property ImportProfileCommand As ICommand = New SimpleCommand(Sub(x) ImportProfile())

    ''' <summary>
    ''' Replaces the parameters with those of a profile file (/ModbusProfile/Parameters).
    ''' </summary>
    Private Sub ImportProfile()
        ' The filter is the description, a bar, then *.xml, so the dialog lists only .xml files
        ' under that description.
        Dim dlg As New Microsoft.Win32.OpenFileDialog With {.Title = Tx.Strings.Dialog_SensorProfileChooseFile_Title, .Filter = Tx.Strings.Dialog_SensorProfileChooseFile_Desc & "|*.xml"}
        ' ShowDialog returns a nullable Boolean, and "= True" is false when it is Nothing. Only
        ' the concrete SensorsLibrary.Modbus can load a profile; other IModbus implementations are
        ' skipped.
        If dlg.ShowDialog() = True AndAlso TypeOf Modbus Is SensorsLibrary.Modbus Then
            ' IsModified is set only when the load reports success. ReadingsText is re-raised
            ' either way once a file was chosen.
            If CType(Modbus, SensorsLibrary.Modbus).LoadParametersFromXmlFile(dlg.FileName, True) Then IsModified = True
            NotifyPropertyChanged(NameOf(ReadingsText))
        End If
    End Sub

    Private Sub Handle_NewReading(sender As Object, e As EventArgs)
        ' A new reading changes only the values, so only ReadingsText is re-raised.
        NotifyPropertyChanged(NameOf(ReadingsText))
    End Sub

    Private Sub Handle_NewStatus(sender As Object, e As EventArgs)
        NotifyPropertyChanged(NameOf(IsActive))
        NotifyPropertyChanged(NameOf(Status))
    End Sub

    Friend Sub Disconnect()
        ' AddressOf on the same method gives an equal delegate, which is what lets RemoveHandler
        ' find the one added in the constructor.
        RemoveHandler Modbus.NewReading, AddressOf Handle_NewReading
        RemoveHandler Modbus.NewStatus, AddressOf Handle_NewStatus
    End Sub
End Class

''' <summary>
''' One thickness gauge: its reading in mm or inches, the echo count, and its settings window.
''' </summary>
Public Class ThicknessGauge_ViewModel
    Inherits SelectableObject_ViewModel

    Public ReadOnly Property Gauge As IThicknessGauge

    Public Sub New(tg As IThicknessGauge)
        _Gauge = tg
        AddHandler tg.NewReading, AddressOf Handle_NewReading
        ' Both events go to one handler, which re-raises all four displayed values whichever event
        ' came.
        AddHandler tg.NewStatus, AddressOf Handle_NewReading
    End Sub

    Public Property DeviceName As String
        Get
            Return Gauge.DeviceName
        End Get
        Set(value As String)
            Gauge.DeviceName = value
            ' The new name is set on the gauge and then passed to the service before the view is
            ' told.
            SM.SM_UpdateThicknessGauge(Gauge)
            NotifyPropertyChanged(NameOf(DeviceName))
        End Set
    End Property

    Public ReadOnly Property Status As String
        Get
            Return Gauge.Status.ToString
        End Get
    End Property

    ''' <summary>
    ''' The placeholder while the gauge is not active or has no reading.
    ''' </summary>
    Public ReadOnly Property Reading As String
        Get
            ' The placeholder is shown when the gauge is not Active or its value is NaN, even if a
            ' number was read earlier.
            If Gauge.Status <> DeviceStatus.Active OrElse Double.IsNaN(Gauge.Value) Then Return LocalStrings.PlaceholderString
            ' Three decimals are passed to DoubleTS for inches and two for millimetres, so the
            ' shown precision follows Imperial.
            Return StringUtilities.DoubleTS(Gauge.Value, If(Gauge.Imperial, 3, 2))
        End Get
    End Property

    Public ReadOnly Property Unit As String
        Get
            Return If(Gauge.Imperial, My.Resources.UM_Inch, My.Resources.UM_Millimeter)
        End Get
    End Property

    Public ReadOnly Property Strength As Integer
        Get
            Return Gauge.Strength
        End Get
    End Property

    ''' <summary>
    ''' ShowDialog in ShowSettings blocks until the window closes, then the task from Apply is
    ''' awaited inside this Async Sub.
    ''' </summary>
    Public ReadOnly Property SettingsCommand As ICommand = New SimpleCommand(Async Sub(x) Await ShowSettings())

    ''' <summary>
    ''' The settings are applied when the window is closed.
    ''' </summary>
    Private Function ShowSettings() As Task
        Dim vm As New WndThicknessGaugeSettings_ViewModel(Gauge)
        Call New WndThicknessGaugeSettings_View(vm).ShowDialog()
        ' Apply is called however the window was closed, since no dialog result is checked.
        Return vm.Apply()
    End Function

    Private Sub Handle_NewReading(sender As Object, e As EventArgs)
        NotifyPropertyChanged(NameOf(Reading))
        NotifyPropertyChanged(NameOf(Unit))
        NotifyPropertyChanged(NameOf(Strength))
        NotifyPropertyChanged(NameOf(Status))
    End Sub

    Friend Sub Disconnect()
        RemoveHandler Gauge.NewReading, AddressOf Handle_NewReading
        RemoveHandler Gauge.NewStatus, AddressOf Handle_NewReading
    End Sub
End Class

''' <summary>
''' The gauge's settings; Apply keeps them (IThicknessGauge.SetConfigurationAsync).
''' </summary>
Public Class WndThicknessGaugeSettings_ViewModel
    Inherits ObservableObject

    ''' <summary>
    ''' The gauge is kept so Apply writes back to the same gauge the window was opened for.
    ''' </summary>
    Private ReadOnly gauge As IThicknessGauge

    Public Property Imperial As Boolean
    Public Property Velocity As Short
    Public Property Range As SensorHub.CygnusRange
    Public Property Echo As SensorHub.CygnusEcho
    Public Property DeepCoat As Boolean
    Public Property Probe As SensorHub.CygnusProbe

    ''' <summary>
    ''' Enum.GetValues returns every member of the enum, sorted by underlying value. These arrays
    ''' fill the window's choice lists.
    ''' </summary>
    Public ReadOnly Property Ranges As Array = [Enum].GetValues(GetType(SensorHub.CygnusRange))
    Public ReadOnly Property Echoes As Array = [Enum].GetValues(GetType(SensorHub.CygnusEcho))
    Public ReadOnly Property Probes As Array = [Enum].GetValues(GetType(SensorHub.CygnusProbe))

    Public Sub New(tg As IThicknessGauge)
        gauge = tg
        ' The current settings are copied in so the window opens showing them. Edits stay in this
        ' view model and leave the gauge untouched until Apply.
        Imperial = tg.Imperial
        Velocity = tg.Velocity
        Range = tg.Range
        Echo = tg.Echo
        DeepCoat = tg.DeepCoat
        Probe = tg.Probe
    End Sub

    Friend Function Apply() As Task
        ' All six values are written onto the gauge first. SetConfigurationAsync then runs with
        ' them, and its task is returned to the caller to await.
        gauge.Imperial = Imperial
        gauge.Velocity = Velocity
        gauge.Range = Range
        gauge.Echo = Echo
        gauge.DeepCoat = DeepCoat
        gauge.Probe = Probe
        Return gauge.SetConfigurationAsync()
    End Function
End Class

''' <summary>
''' Sets a depth meter's surface reference: typed in (bar), or taken from its next reading.
''' </summary>
Public Class WndSetDmReference_ViewModel
    Inherits ObservableObject

    Public ReadOnly Property Depthmeter As IDepthmeter
    Public Property ReferenceText As String

    Public ReadOnly Property CurrentPressure As String
        Get
            ' NaN shows the placeholder, and any other pressure is shown with four decimals.
            ' Nothing in this class raises a change for CurrentPressure.
            If Double.IsNaN(Depthmeter.Pressure) Then Return LocalStrings.PlaceholderString
            Return StringUtilities.DoubleTS(Depthmeter.Pressure, 4)
        End Get
    End Property

    ''' <summary>
    ''' The command only calls ToggleReferenceReading on the meter. The reading itself and the new
    ''' reference come from the meter, not from this view model.
    ''' </summary>
    Public ReadOnly Property TakeReadingCommand As ICommand = New SimpleCommand(Sub(x) Depthmeter.ToggleReferenceReading())
    Public ReadOnly Property ApplyCommand As ICommand = New SimpleCommand(Sub(x) Apply())

    Public Sub New(dm As IDepthmeter)
        _Depthmeter = dm
        ' With a NaN reference, ReferenceText stays Nothing and the box opens empty. Otherwise it
        ' shows the reference with four decimals.
        If Not Double.IsNaN(dm.SurfaceReference) Then ReferenceText = StringUtilities.DoubleTS(dm.SurfaceReference, 4)
    End Sub

    ''' <summary>
    ''' A number typed in becomes the reference and is saved; False when it is no number.
    ''' </summary>
    Friend Function Apply() As Boolean
        Dim value As Double
        ' Double.TryParse uses the current culture, so "1.0132" and "1,0132" parse differently
        ' depending on it. Nothing, empty or non-numeric text returns False and leaves the
        ' reference unchanged.
        If Not Double.TryParse(ReferenceText, value) Then Return False
        ' The parsed number is set as the meter's reference. ApplyCommand ignores the returned
        ' Boolean.
        Depthmeter.SurfaceReference = value
        Return True
    End Function
End Class
