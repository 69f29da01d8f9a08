' Keeps the program's registry of sensors, grouped by kind into depthmeters, gas analyzers, Modbus
' devices, positioning devices and thickness gauges, plus the sensor hubs that carry them over
' serial COM ports or host:port network links. SM_Initialize must run first: it reloads hubs and
' sensors from the XML save file and starts a one-second dispatcher timer. Each tick polls every
' sensor and, when some stay inactive or lost, sweeps the ports to capture them again. The Add,
' Update and Remove methods keep the in-memory lists and the save file in step, with each list
' guarded by its own lock and handed out only as read-only copies. SM_ScanForSensors_Async probes
' ports for attached devices and waits for running ticks through readingsensors, while ticks skip
' themselves whenever a scan is flagged.
Imports System.IO.Ports
Imports SensorsLibrary.Depthmeter
Imports System.ComponentModel
Imports System.Security
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.Windows.Threading

Public Module SensorModule
    ''' <summary>
    ''' Set once SM_Initialize has run to the end; later calls to SM_Initialize then do nothing.
    ''' </summary>
    Private isInit As Boolean = False

    ''' <summary>
    ''' Dispatcher handed in at initialisation and passed to the save file and to simulated sensors;
    ''' when it is Nothing, addresses in the simulation tables build ordinary devices instead.
    ''' </summary>
    Friend uidispatcher As Dispatcher
    ''' <summary>
    ''' Stays Nothing when SM_Initialize gets no save path, so every localsave?. call in the module
    ''' is skipped and changes live only in memory.
    ''' </summary>
    Private localsave As XmlFile_Sensors
    Private sensorstimer_1000ms As DispatcherTimer

    ''' <summary>
    ''' Starts at 1 and is halved by SM_Initialize until adding it to 1 no longer changes 1; for
    ''' Double that stops at 2^-53, about 1.11e-16, because 1 + 2^-52 is still distinct from 1 while
    ''' 1 + 2^-53 rounds back to 1.
    ''' </summary>
    Private _epsilon As Double = 1
    Public ReadOnly Property Epsilon As Double
        Get
            Return _epsilon
        End Get
    End Property

    ''' <summary>
    ''' Each sensor list has its own lock object, so work on one kind never blocks another; the
    ''' private properties only hand back these objects.
    ''' </summary>
    Private _depthmeterslock As New Object
    Private ReadOnly Property depthmeterslock As Object
        Get
            Return _depthmeterslock
        End Get
    End Property
    ''' <summary>
    ''' An address from this table makes SM_AddDepthmeter build a DepthmeterSimulation, provided a
    ''' dispatcher was given at initialisation.
    ''' </summary>
    Friend ReadOnly depthmetersimulationaddresses() As Integer = {-887, -888, -889, -890, -891, -892}

    Private _gasanalyzerslock As New Object
    Private ReadOnly Property gasanalyzerslock As Object
        Get
            Return _gasanalyzerslock
        End Get
    End Property
    ''' <summary>
    ''' Same role for SM_AddGasAnalyzer, which then builds a GasAnalyzerSimulation.
    ''' </summary>
    Friend ReadOnly gasanalyzersimulationaddresses() As Integer = {-881, -882, -883, -884, -885, -886}

    Private _modbuslock As New Object
    Private ReadOnly Property modbuslock As Object
        Get
            Return _modbuslock
        End Get
    End Property

    Private _positioningdeviceslock As New Object
    Private ReadOnly Property positioningdeviceslock As Object
        Get
            Return _positioningdeviceslock
        End Get
    End Property

    Private _sensorhubslock As New Object
    Private ReadOnly Property sensorhubslock As Object
        Get
            Return _sensorhubslock
        End Get
    End Property
    ''' <summary>
    ''' Guarded by sensorhubslock; holds hubs added by SM_AddSensorHub, those loaded at start-up and
    ''' those a scan or a sweep found to carry devices.
    ''' </summary>
    Private sensorhubs As New List(Of SensorHub)
    ''' <summary>
    ''' Ticks left before the timer sweeps the ports for lost sensors; it only counts down on ticks
    ''' that see an inactive or lost sensor and is set back to 5 after each sweep.
    ''' </summary>
    Private hubdetector_countdown As UShort = 5

    ''' <summary>
    ''' Ticks still reading sensors; SM_ScanForSensors_Async waits until there are none.
    ''' </summary>
    Private readingsensors As Integer = 0


    Private _thicknessgaugeslock As New Object
    Private ReadOnly Property thicknessgaugeslock As Object
        Get
            Return _thicknessgaugeslock
        End Get
    End Property

    ''' <summary>
    ''' Each list is read and changed only under its matching lock; outside code sees copies through
    ''' the SM_ properties.
    ''' </summary>
    Private depthmeters As New List(Of IDepthmeter)
    Private gasanalyzers As New List(Of IGasAnalyzer)
    Private modbusdevices As New List(Of IModbus)
    Private positioningdevices As New List(Of IPositioningDevice)
    Private thicknessgauges As New List(Of IThicknessGauge)

    Public Property SM_RawData As String = String.Empty
    Public ReadOnly Property SM_ScanningData As New ScanningData
    ''' <summary>
    ''' Same flag as SM_LorrotroBroadcast.Active.
    ''' </summary>
    Public Property SM_Unlocked_Lorrotro As Boolean
        Get
            Return SM_LorrotroBroadcast.Active
        End Get
        Set(value As Boolean)
            SM_LorrotroBroadcast.Active = value
        End Set
    End Property
    ''' <summary>
    ''' Its Readings dictionary, guarded by ReadingsLock, supplies the first entries of a scan
    ''' result when the Lorrotro option is on.
    ''' </summary>
    Public ReadOnly Property SM_LorrotroBroadcast As New LorrotroBroadcast

    ''' <summary>
    ''' Each of these getters copies the list under its lock and wraps the copy, so callers can
    ''' enumerate freely while sensors are added or removed, but the snapshot does not follow later
    ''' changes.
    ''' </summary>
    Public ReadOnly Property SM_Depthmeters As ObjectModel.ReadOnlyCollection(Of IDepthmeter)
        Get
            Dim list As New List(Of IDepthmeter)
            SyncLock depthmeterslock
                For Each dm As IDepthmeter In depthmeters
                    list.Add(dm)
                Next
            End SyncLock
            Return list.AsReadOnly
        End Get
    End Property
    Public ReadOnly Property SM_GasAnalyzers As ObjectModel.ReadOnlyCollection(Of IGasAnalyzer)
        Get
            Dim list As New List(Of IGasAnalyzer)
            SyncLock gasanalyzerslock
                For Each ga As IGasAnalyzer In gasanalyzers
                    list.Add(ga)
                Next
            End SyncLock
            Return list.AsReadOnly
        End Get
    End Property
    Public ReadOnly Property SM_PositioningDevices As ObjectModel.ReadOnlyCollection(Of IPositioningDevice)
        Get
            Dim list As New List(Of IPositioningDevice)
            SyncLock positioningdeviceslock
                For Each pd As IPositioningDevice In positioningdevices
                    list.Add(pd)
                Next
            End SyncLock
            Return list.AsReadOnly
        End Get
    End Property
    Public ReadOnly Property SM_SensorHubs As ObjectModel.ReadOnlyCollection(Of SensorHub)
        Get
            Dim list As New List(Of SensorHub)
            SyncLock sensorhubslock
                For Each sh As SensorHub In sensorhubs
                    list.Add(sh)
                Next
            End SyncLock
            Return list.AsReadOnly
        End Get
    End Property
    Public ReadOnly Property SM_ThicknessGauges As ObjectModel.ReadOnlyCollection(Of IThicknessGauge)
        Get
            Dim list As New List(Of IThicknessGauge)
            SyncLock thicknessgaugeslock
                For Each tg As IThicknessGauge In thicknessgauges
                    list.Add(tg)
                Next
            End SyncLock
            Return list.AsReadOnly
        End Get
    End Property
    Public ReadOnly Property SM_Modbus As ObjectModel.ReadOnlyCollection(Of IModbus)
        Get
            Dim list As New List(Of IModbus)
            SyncLock modbuslock
                For Each mb As IModbus In modbusdevices
                    list.Add(mb)
                Next
            End SyncLock
            Return list.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Reads the DescriptionAttribute on the enum member named by val.ToString; without one it
    ''' returns that name, and any exception on the way gives an empty string. Example: a member
    ''' marked Description("Depth") gives "Depth", an undecorated member Foo gives "Foo".
    ''' </summary>
    Public Function GetDescAttr(val As [Enum]) As String
        Try
            Dim attributes = val.GetType?.GetField(val.ToString())?.GetCustomAttributes(GetType(DescriptionAttribute), False)
            Return If(attributes IsNot Nothing AndAlso attributes.Length > 0, DirectCast(attributes(0), DescriptionAttribute).Description, val.ToString())
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Lists serial ports from the SERIALCOMM device map under HKEY_LOCAL_MACHINE, whose value data
    ''' are the port names, leaving out entries whose value names contain BthModem or com0com.
    ''' </summary>
    Public Function GetPortNames() As String()
        Dim indexkey As String = "HARDWARE\\DEVICEMAP\\SERIALCOMM"
        Dim entrykey As String = "HARDWARE\\DEVICEMAP\\SERIALCOMM"
        Dim ports As String()
        Dim localMachine As RegistryKey = Nothing
        Dim localKey As RegistryKey = Nothing
        ' The read permission is asserted for the registry reads and reverted in Finally, so the
        ' assert does not outlive this call even when a read throws.
        Dim regpermis As New RegistryPermission(RegistryPermissionAccess.Read, "HKEY_LOCAL_MACHINE\\" + indexkey)
        regpermis.Assert()
        Try
            localMachine = Registry.LocalMachine
            localKey = localMachine.OpenSubKey(entrykey, False)
            If localKey IsNot Nothing Then
                Dim i As Integer = 0
                Dim valueNames As String() = localKey.GetValueNames
                ' Sized one past the value count, then cut down to the i ports actually kept; with
                ' three values of which one is skipped, i ends at 2 and the array at two slots.
                ' With every value skipped, i - 1 is -1 and the array becomes empty.
                ReDim ports(valueNames.Length)
                For idxval As Integer = 0 To valueNames.Length - 1
                    If Not valueNames(idxval).Contains("BthModem") AndAlso
                            Not valueNames(idxval).Contains("com0com") Then
                        ports(i) = localKey.GetValue(valueNames(idxval))
                        i += 1
                    End If
                Next
                ReDim Preserve ports(i - 1)
            End If
        Finally
            If localMachine IsNot Nothing Then
                localMachine.Close()
            End If
            If localKey IsNot Nothing Then
                localKey.Close()
            End If
            CodeAccessPermission.RevertAssert()
        End Try
        ' ports is still Nothing when the SERIALCOMM key could not be opened; an empty array is
        ' returned then, so callers can filter the result without a null check.
        Return If(ports Is Nothing, {}, ports)
    End Function
    ''' <summary>
    ''' Must run before any polling exists; the DispatcherTimer built below attaches to the
    ''' dispatcher of the calling thread, so ticks run on that thread.
    ''' </summary>
    Public Sub SM_Initialize(Optional ByVal ui_dispatcher As Dispatcher = Nothing, Optional ByVal savepath As String = "")
        If Not isInit Then
            Do
                _epsilon /= 2
            Loop While 1 + _epsilon <> 1

            uidispatcher = ui_dispatcher
            ' The broadcast listener runs only under a licence with the Lorrotro option.
            SM_Unlocked_Lorrotro = LicenseLibrary.LicenseModule.LM_Unlocked_Lorrotro

            ' Without a save path nothing is loaded and localsave stays Nothing.
            If Not String.IsNullOrWhiteSpace(savepath) Then
                localsave = New XmlFile_Sensors(uidispatcher, savepath)
                localsave.LoadXmlDocument()

                Dim allhubs As List(Of String)
                Try
                    allhubs = localsave.GetAllSensorHubs()
                Catch ex As Exception
                    allhubs = New List(Of String)
                End Try

                ' Saved hubs are stored as host:port text; an entry without a colon or with a
                ' non-numeric port throws inside the Try and is skipped, while the rest still
                ' load.
                For Each hubname As String In allhubs
                    Try
                        Dim hubprops = hubname.Split(":"c)
                        SM_AddSensorHub(hubprops(0), Integer.Parse(hubprops(1)))
                    Catch ex As Exception

                    End Try
                Next

                ' Saved sensors go straight into the lists by their Type, not through the SM_Add
                ' methods, so they are not written back to the save file; a type not handled below
                ' is dropped.
                Dim sns As List(Of ISensor)
                Try
                    sns = localsave.GetAllSensors
                Catch ex As Exception
                    sns = New List(Of ISensor)
                End Try
                For Each s As ISensor In sns
                    If s.Type = SensorTypes.Keller Then
                        SyncLock depthmeterslock
                            depthmeters.Add(s)
                        End SyncLock
                    ElseIf s.Type = SensorTypes.Lorrotro Or s.Type = SensorTypes.SatSystems Then
                        SyncLock gasanalyzerslock
                            gasanalyzers.Add(s)
                        End SyncLock
                    ElseIf s.Type = SensorTypes.Modbus Then
                        SyncLock modbuslock
                            modbusdevices.Add(s)
                        End SyncLock
                    ElseIf s.Type = SensorTypes.NmeaPos Then
                        SyncLock positioningdeviceslock
                            positioningdevices.Add(s)
                        End SyncLock
                    ElseIf s.Type = SensorTypes.Cygnus Then
                        SyncLock thicknessgaugeslock
                            thicknessgauges.Add(s)
                        End SyncLock
                    End If
                Next
            End If


            ' Polling every second starts only after the saved sensors are in the lists.
            sensorstimer_1000ms = New DispatcherTimer(DispatcherPriority.Normal)
            AddHandler sensorstimer_1000ms.Tick, AddressOf SensorsTimer_1000msTick
            sensorstimer_1000ms.Interval = New TimeSpan(0, 0, 1)
            sensorstimer_1000ms.Start()

            isInit = True
        End If
    End Sub
    ''' <summary>
    ''' Closes every open hub and empties the hub list; the sensor lists, the save file and the
    ''' timer are left as they are.
    ''' </summary>
    Public Sub SM_Close()
        sensorhubs.ForEach(Sub(h)
                               If h.IsOpen Then
                                   Call h.Close()
                               End If
                           End Sub)
        sensorhubs.Clear()
    End Sub

    ''' <summary>
    ''' Linear search returning the first depthmeter with that address; Return inside SyncLock still
    ''' releases the lock.
    ''' </summary>
    Public Function SM_GetDepthmeter(ByVal address As Integer) As IDepthmeter
        SyncLock depthmeterslock
            For Each dm As IDepthmeter In depthmeters
                If dm.Address = address Then
                    Return dm
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the existing depthmeter for an address rather than adding a second one.
    ''' </summary>
    Public Function SM_AddDepthmeter(ByVal address As Integer, Optional ByVal name As String = "") As IDepthmeter
        Dim dm_existing As IDepthmeter = SM_GetDepthmeter(address)
        If dm_existing IsNot Nothing Then Return dm_existing

        Dim dm As IDepthmeter
        If depthmetersimulationaddresses.Contains(address) And uidispatcher IsNot Nothing Then
            dm = New DepthmeterSimulation(uidispatcher, address, name)
        Else
            dm = New Depthmeter(address, name)
        End If

        ' A new depthmeter whose Address is -1 is rejected: it is neither saved nor listed, and
        ' the caller gets Nothing.
        If dm.Address <> -1 Then
            localsave?.AddSensor(dm, False)
            SyncLock depthmeterslock
                depthmeters.Add(dm)
            End SyncLock
            Return dm
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Update only writes the sensor's current state to the save file; an unknown address does
    ''' nothing.
    ''' </summary>
    Public Sub SM_UpdateDepthmeter(ByVal address As Integer)
        SM_UpdateDepthmeter(SM_GetDepthmeter(address))
    End Sub
    Public Sub SM_UpdateDepthmeter(ByVal targetDM As IDepthmeter)
        If targetDM IsNot Nothing Then
            localsave?.UpdateSensor(targetDM)
        End If
    End Sub
    Public Sub SM_RemoveDepthmeter(ByVal address As Integer)
        SM_RemoveDepthmeter(SM_GetDepthmeter(address))
    End Sub
    ''' <summary>
    ''' A simulated depthmeter is closed before it leaves the list, then its entry is deleted from
    ''' the save file.
    ''' </summary>
    Public Sub SM_RemoveDepthmeter(ByVal targetDM As IDepthmeter)
        If targetDM IsNot Nothing Then
            If TypeOf targetDM Is DepthmeterSimulation Then
                CType(targetDM, DepthmeterSimulation).Close()
            End If

            localsave?.DeleteSensor(targetDM)
            SyncLock depthmeterslock
                depthmeters.Remove(targetDM)
            End SyncLock
        End If
    End Sub


    Public Function SM_GetGasAnalyzer(ByVal address As Integer) As IGasAnalyzer
        SyncLock gasanalyzerslock
            For Each ga As IGasAnalyzer In gasanalyzers
                If ga.Address = address Then
                    Return ga
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    Public Function SM_AddGasAnalyzer(ByVal address As Integer, Optional ByVal name As String = "") As IGasAnalyzer
        Dim ga_existing As IGasAnalyzer = SM_GetGasAnalyzer(address)
        If ga_existing IsNot Nothing Then Return ga_existing

        Dim ga As IGasAnalyzer
        If gasanalyzersimulationaddresses.Contains(address) And uidispatcher IsNot Nothing Then
            ga = New GasAnalyzerSimulation(uidispatcher, address, name)
        Else
            ga = New GasAnalyzer(address, name)
        End If

        ' Here the rejecting value is 0: a gas analyzer whose Address is 0 is neither saved nor
        ' listed.
        If ga.Address <> 0 Then
            localsave?.AddSensor(ga, False)
            SyncLock gasanalyzerslock
                gasanalyzers.Add(ga)
            End SyncLock
            Return ga
        Else
            Return Nothing
        End If
    End Function
    Public Sub SM_UpdateGasAnalyzer(ByVal address As Integer)
        SM_UpdateGasAnalyzer(SM_GetGasAnalyzer(address))
    End Sub
    Public Sub SM_UpdateGasAnalyzer(ByVal targetGA As IGasAnalyzer)
        If targetGA IsNot Nothing Then
            localsave?.UpdateSensor(targetGA)
        End If
    End Sub
    Public Sub SM_RemoveGasAnalyzer(ByVal address As Integer)
        SM_RemoveGasAnalyzer(SM_GetGasAnalyzer(address))
    End Sub
    ''' <summary>
    ''' Same order as for depthmeters: close a simulation, delete from the save file, then drop from
    ''' the list.
    ''' </summary>
    Public Sub SM_RemoveGasAnalyzer(ByVal targetGA As IGasAnalyzer)
        If targetGA IsNot Nothing Then
            If TypeOf targetGA Is GasAnalyzerSimulation Then
                CType(targetGA, GasAnalyzerSimulation).Close()
            End If

            localsave?.DeleteSensor(targetGA)
            SyncLock gasanalyzerslock
                gasanalyzers.Remove(targetGA)
            End SyncLock
        End If
    End Sub

    Public Function SM_GetModbus(ByVal address As Integer) As IModbus
        SyncLock modbuslock
            For Each mb As IModbus In modbusdevices
                If mb.Address = address Then
                    Return mb
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    ''' <summary>
    ''' There is no simulation path for Modbus devices; a device reporting Address -1 is rejected.
    ''' </summary>
    Public Function SM_AddModbus(ByVal address As Integer, Optional ByVal name As String = "") As IModbus
        Dim mb_existing As IModbus = SM_GetModbus(address)
        If mb_existing IsNot Nothing Then Return mb_existing

        Dim mb As IModbus = New Modbus(address, name)

        If mb.Address <> -1 Then
            localsave?.AddSensor(mb, False)
            SyncLock modbuslock
                modbusdevices.Add(mb)
            End SyncLock
            Return mb
        Else
            Return Nothing
        End If
    End Function
    Public Sub SM_UpdateModbus(ByVal address As Integer)
        SM_UpdateModbus(SM_GetModbus(address))
    End Sub
    Public Sub SM_UpdateModbus(ByVal targetMB As IModbus)
        If targetMB IsNot Nothing Then
            localsave?.UpdateSensor(targetMB)
        End If
    End Sub
    Public Sub SM_RemoveModbus(ByVal address As Integer)
        SM_RemoveModbus(SM_GetModbus(address))
    End Sub
    Public Sub SM_RemoveModbus(ByVal targetMB As IModbus)
        If targetMB IsNot Nothing Then
            localsave?.DeleteSensor(targetMB)
            SyncLock modbuslock
                modbusdevices.Remove(targetMB)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Positioning devices are keyed by serial text, not by address, compared by plain string
    ''' equality.
    ''' </summary>
    Public Function SM_GetPositioningDevice(ByVal serial As String) As IPositioningDevice
        SyncLock positioningdeviceslock
            For Each pd As IPositioningDevice In positioningdevices
                If pd.Serial = serial Then
                    Return pd
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    Public Function SM_AddPositioningDevice(ByVal serial As String, Optional ByVal name As String = "") As IPositioningDevice
        Dim pd_existing As IPositioningDevice = SM_GetPositioningDevice(serial)
        If pd_existing IsNot Nothing Then Return pd_existing

        Dim pd As IPositioningDevice = New PositioningDevice(serial, name)

        ' The test runs the other way from depthmeters: a positioning device is accepted only when
        ' its Address is -1, and any other address yields Nothing.
        If pd.Address = -1 Then
            localsave?.AddSensor(pd, False)
            SyncLock positioningdeviceslock
                positioningdevices.Add(pd)
            End SyncLock
            Return pd
        Else
            Return Nothing
        End If
    End Function
    Public Sub SM_UpdatePositioningDevice(ByVal serial As String)
        SM_UpdatePositioningDevice(SM_GetPositioningDevice(serial))
    End Sub
    Public Sub SM_UpdatePositioningDevice(ByVal targetPD As IPositioningDevice)
        If targetPD IsNot Nothing Then
            localsave?.UpdateSensor(targetPD)
        End If
    End Sub
    Public Sub SM_RemovePositioningDevice(ByVal serial As String)
        SM_RemovePositioningDevice(SM_GetPositioningDevice(serial))
    End Sub
    ''' <summary>
    ''' For an NmeaPos device the hub it hangs on loses its NmeaPositioningDevice hub type; with no
    ''' Master or no HubTypes the ?. chain skips this step.
    ''' </summary>
    Public Sub SM_RemovePositioningDevice(ByVal targetPD As IPositioningDevice)
        If targetPD IsNot Nothing Then
            If targetPD.Type = SensorTypes.NmeaPos Then
                targetPD.Master?.HubTypes?.Remove(SensorHubType.NmeaPositioningDevice)
            End If

            localsave?.DeleteSensor(targetPD)
            SyncLock positioningdeviceslock
                positioningdevices.Remove(targetPD)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Hubs are keyed by PortName, which is the COM name for serial hubs or host:port for network
    ''' hubs.
    ''' </summary>
    Public Function SM_GetSensorHub(ByVal portname As String) As SensorHub
        SyncLock sensorhubslock
            For Each sh As SensorHub In sensorhubs
                If sh.PortName = portname Then
                    Return sh
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds the host:port key, e.g. address "hubA" and port 4001 give "hubA:4001", and returns an
    ''' existing hub with that key instead of adding a duplicate; a new hub is saved and listed but
    ''' not opened here.
    ''' </summary>
    Public Function SM_AddSensorHub(ByVal address As String, ByVal port As Integer) As SensorHub
        Dim sh_existing As SensorHub = SM_GetSensorHub(address & ":" & port.ToString)
        If sh_existing IsNot Nothing Then Return sh_existing

        Dim sh As New SensorHub(address, port)
        localsave?.AddSensorHub(address & ":" & port.ToString)
        SyncLock sensorhubslock
            sensorhubs.Add(sh)
        End SyncLock
        Return sh
    End Function
    ''' <summary>
    ''' The save entry is deleted even when no hub in the list matches; a matching hub is closed if
    ''' open before removal.
    ''' </summary>
    Public Sub SM_RemoveSensorHub(ByVal portname As String)
        If portname Is Nothing OrElse String.IsNullOrWhiteSpace(portname) Then Exit Sub

        localsave?.DeleteSensorHub(portname)
        SyncLock sensorhubslock
            For Each sh As SensorHub In sensorhubs
                If sh.PortName = portname Then
                    If sh.IsOpen Then sh.Close()
                    ' Removing from the list being enumerated works here only because Exit Sub
                    ' follows at once, so the enumerator is never advanced again; leaving SyncLock
                    ' by Exit Sub releases the lock.
                    sensorhubs.Remove(sh)
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

    Public Function SM_GetThicknessGauge(ByVal address As Integer) As IThicknessGauge
        SyncLock thicknessgaugeslock
            For Each tg As IThicknessGauge In thicknessgauges
                If tg.Address = address Then
                    Return tg
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    Public Function SM_AddThicknessGauge(ByVal address As Integer, Optional ByVal name As String = "") As IThicknessGauge
        Dim tg_existing As IThicknessGauge = SM_GetThicknessGauge(address)
        If tg_existing IsNot Nothing Then Return tg_existing

        Dim tg As IThicknessGauge = New ThicknessGauge(address, name)

        ' Thickness gauges follow the positioning-device rule: accepted only with Address -1.
        If tg.Address = -1 Then
            localsave?.AddSensor(tg, False)
            SyncLock thicknessgaugeslock
                thicknessgauges.Add(tg)
            End SyncLock
            Return tg
        Else
            Return Nothing
        End If
    End Function
    Public Sub SM_UpdateThicknessGauge(ByVal address As Integer)
        SM_UpdateThicknessGauge(SM_GetThicknessGauge(address))
    End Sub
    Public Sub SM_UpdateThicknessGauge(ByVal targetTG As IThicknessGauge)
        If targetTG IsNot Nothing Then
            localsave?.UpdateSensor(targetTG)
        End If
    End Sub
    Public Sub SM_RemoveThicknessGauge(ByVal address As Integer)
        SM_RemoveThicknessGauge(SM_GetThicknessGauge(address))
    End Sub
    ''' <summary>
    ''' For a Cygnus gauge the hub loses its CygnusThicknessGauge hub type before the gauge is
    ''' deleted and unlisted.
    ''' </summary>
    Public Sub SM_RemoveThicknessGauge(ByVal targetTG As IThicknessGauge)
        If targetTG IsNot Nothing Then
            If targetTG.Type = SensorTypes.Cygnus Then
                targetTG.Master?.HubTypes?.Remove(SensorHubType.CygnusThicknessGauge)
            End If

            localsave?.DeleteSensor(targetTG)
            SyncLock thicknessgaugeslock
                thicknessgauges.Remove(targetTG)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Returns the devices found for the chosen sensor types, or for all six when type is Nothing.
    ''' Progress goes into SM_ScanningData: StepSize is the percentage each probed slave adds, and
    ''' ScanProgress_Local ends at 100.
    ''' </summary>
    Public Async Function SM_ScanForSensors_Async(Optional type() As SensorTypes = Nothing) As Task(Of List(Of SlaveSensor))
        ' Waits while the timer is reading or another scan runs. The await hands the thread back
        ' to the message loop so the UI stays responsive, which also lets other UI handlers run,
        ' and re-enter this module, during the wait.
        While readingsensors > 0 Or SM_ScanningData.Scanning
            Await Task.Delay(50)
        End While

        SM_ScanningData.Scanning_Local = True
        SM_ScanningData.ScanProgress_Local = 0
        SM_ScanningData.StepSize = 100

        ' Results are gathered in one list that ListAllSlaves receives for each port in turn.
        Dim scanresults As New List(Of SlaveSensor)
        ' Lorrotro broadcast readings are listed first, without touching any port; entries with
        ' address -1 are left out.
        If SM_Unlocked_Lorrotro Then
            If type Is Nothing OrElse type.Contains(SensorTypes.Lorrotro) Then
                SyncLock SM_LorrotroBroadcast.ReadingsLock
                    For Each ga In SM_LorrotroBroadcast.Readings.Values
                        If ga.Address <> -1 Then
                            scanresults.Add(New SlaveSensor With {.Address = ga.Address, .Type = SensorTypes.Lorrotro})
                        End If
                    Next
                End SyncLock
            End If
        End If

        ' Ports probed are registry ports named COM... plus known network hubs; network hubs not
        ' in the hub list are never probed.
        Dim portnames() As String = GetPortNames()

        Dim scannumports As String() = portnames.Where(Function(x) x.StartsWith("COM")).ToArray
        Dim scanhubs() As String = sensorhubs.Where(Function(x) x.PortName.Contains(":")).Select(Function(x) x.PortName).ToArray
        If scannumports.Count + scanhubs.Count > 0 Then
            Dim num_of_slaves_each_port As Integer = 0
            ' Counts probes per port: 1 each for Lorrotro, Cygnus and NmeaPos, 99 for Keller, 254
            ' each for Modbus and SatSystems. With type Nothing that is 610; with two COM ports
            ' and one network hub StepSize is 100 / 3 / 610, about 0.055.
            For Each tt As SensorTypes In If(type, {SensorTypes.Lorrotro, SensorTypes.Cygnus, SensorTypes.Keller, SensorTypes.Modbus, SensorTypes.NmeaPos, SensorTypes.SatSystems})
                If tt = SensorTypes.Lorrotro Then
                    num_of_slaves_each_port += 1
                ElseIf tt = SensorTypes.Cygnus Then
                    num_of_slaves_each_port += 1
                ElseIf tt = SensorTypes.Keller Then
                    num_of_slaves_each_port += 99
                ElseIf tt = SensorTypes.Modbus OrElse tt = SensorTypes.SatSystems Then
                    num_of_slaves_each_port += 254
                ElseIf tt = SensorTypes.NmeaPos Then
                    num_of_slaves_each_port += 1
                End If
            Next

            SM_ScanningData.StepSize = 100 / (scannumports.Count + scanhubs.Count) / num_of_slaves_each_port
        End If


        ' A known hub is reused and hubfound tells ListAllSlaves so; otherwise a temporary hub is
        ' built from the port text and opened on the thread pool, and a failed open skips the
        ' port.
        For Each scanport As String In scannumports.Concat(scanhubs)
            Dim targethub As SensorHub = Nothing
            Dim hubfound = False
            For Each sh As SensorHub In sensorhubs
                If sh.PortName = scanport Then
                    targethub = sh
                    hubfound = True
                    Exit For
                End If
            Next

            If targethub Is Nothing Then
                If scanport.Contains(":") Then
                    Dim hubprops = scanport.Split(":"c)
                    targethub = New SensorHub(hubprops(0), Integer.Parse(hubprops(1)))
                Else
                    targethub = New SensorHub(scanport)
                End If

                If Await Task.Run(Function()
                                      Try
                                          targethub.Open()
                                          Return True
                                      Catch ex As Exception
                                          Return False
                                      End Try
                                  End Function) = False Then
                    targethub = Nothing
                End If
            End If

            ' Exceptions from ListAllSlaves are swallowed, so a failing port leaves the results
            ' from earlier ports intact and the scan moves on.
            If targethub IsNot Nothing Then
                Await Task.Run(Sub()
                                   Try
                                       targethub.ListAllSlaves(scanresults, hubfound, type, SM_ScanningData)
                                   Catch ex As Exception

                                   End Try
                               End Sub)
                ' Hubs that gained hub types join the list; a listed serial hub with no types left
                ' is dropped, while network hubs stay listed even when empty; an unlisted hub with
                ' no types is closed.
                SyncLock sensorhubslock
                    If targethub.HubTypes.Count > 0 And Not sensorhubs.Contains(targethub) Then
                        sensorhubs.Add(targethub)
                    ElseIf targethub.HubTypes.Count = 0 And sensorhubs.Contains(targethub) Then
                        If Not targethub.PortName.Contains(":") Then
                            sensorhubs.Remove(targethub)
                        End If
                    ElseIf Not sensorhubs.Contains(targethub) Then
                        targethub.Close()
                    End If
                End SyncLock
            End If
        Next

        SM_ScanningData.Scanning_Local = False
        SM_ScanningData.ScanProgress_Local = 100

        Return scanresults
    End Function
    ''' <summary>
    ''' Starts each second on the dispatcher and returns at once while a scan is flagged. It polls
    ''' each sensor not already reading and whose hub is not capturing, then, on the fifth tick that
    ''' sees inactive or lost sensors, sweeps the ports to recapture them.
    ''' </summary>
    Private Async Sub SensorsTimer_1000msTick()
        If SM_ScanningData.Scanning Then Exit Sub
        ' Counted up here and down at the end so SM_ScanForSensors_Async waits for this tick;
        ' Interlocked is used because the decrement may run on a thread-pool thread.
        Threading.Interlocked.Increment(readingsensors)

        ' Depthmeters are snapshotted with ToList directly, the other kinds through their SM_
        ' properties; each loop walks a copy, so sensors added or removed meanwhile do not disturb
        ' it.
        For Each dm As IDepthmeter In depthmeters.ToList
            If dm.IsReading OrElse dm.Master?.IsCapturing Then Continue For

            ' ConfigureAwait(False) lets everything after the first awaited read continue on a
            ' thread-pool thread rather than the dispatcher thread that raised the tick. That
            ' includes the hub sweep and counting this tick out of readingsensors.
            Await dm.ReadDataAsync().ConfigureAwait(False)
        Next

        For Each ga As IGasAnalyzer In SM_GasAnalyzers
            If ga.IsReading OrElse ga.Master?.IsCapturing Then Continue For

            Await ga.ReadDataAsync().ConfigureAwait(False)
        Next

        For Each mb As IModbus In SM_Modbus
            If mb.IsReading OrElse mb.Master?.IsCapturing Then Continue For

            Await mb.ReadDataAsync().ConfigureAwait(False)
        Next

        For Each pd As IPositioningDevice In SM_PositioningDevices
            If pd.IsReading OrElse pd.Master?.IsCapturing Then Continue For

            Await pd.ReadDataAsync().ConfigureAwait(False)
        Next

        For Each tg As IThicknessGauge In SM_ThicknessGauges
            If tg.IsReading OrElse tg.Master?.IsCapturing Then Continue For

            Await tg.ReadDataAsync().ConfigureAwait(False)
        Next

        ' Gathers every sensor whose Status is Inactive or Lost after the reads; this list drives
        ' the countdown and is handed to each hub in the sweep.
        Dim disconsensors As New List(Of ISensorBase)
        For Each dm As IDepthmeter In SM_Depthmeters
            If dm.Status = DeviceStatus.Inactive Or dm.Status = DeviceStatus.Lost Then disconsensors.Add(dm)
        Next
        For Each ga As IGasAnalyzer In SM_GasAnalyzers
            If ga.Status = DeviceStatus.Inactive Or ga.Status = DeviceStatus.Lost Then disconsensors.Add(ga)
        Next
        For Each mb As IModbus In SM_Modbus
            If mb.Status = DeviceStatus.Inactive Or mb.Status = DeviceStatus.Lost Then disconsensors.Add(mb)
        Next
        For Each pd As IPositioningDevice In SM_PositioningDevices
            If pd.Status = DeviceStatus.Inactive Or pd.Status = DeviceStatus.Lost Then disconsensors.Add(pd)
        Next
        For Each tg As IThicknessGauge In SM_ThicknessGauges
            If tg.Status = DeviceStatus.Inactive Or tg.Status = DeviceStatus.Lost Then disconsensors.Add(tg)
        Next
        If disconsensors?.Count > 0 Then
            ' Example: with sensors lost on every tick the countdown goes 5, 4, 3, 2, 1, 0 and the
            ' sweep runs on the fifth such tick; ticks with nothing lost leave it where it is.
            If hubdetector_countdown > 0 Then
                hubdetector_countdown -= 1
            End If
            If hubdetector_countdown = 0 Then

                Dim portnames() As String = GetPortNames()
                Dim scannumports As String() = portnames.Where(Function(x) x.StartsWith("COM")).ToArray
                ' Same port set as the scan: registry COM ports plus listed network hubs.
                Dim scanhubs() As String = SM_SensorHubs.Where(Function(x) x.PortName.Contains(":")).Select(Function(x) x.PortName).ToArray

                For Each scanport As String In scannumports.Concat(scanhubs)
                    Dim targethub As SensorHub = Nothing
                    ' Unlike the scan, this loop has no Exit For, so if two hubs share a port name
                    ' the last one wins.
                    For Each sh As SensorHub In SM_SensorHubs
                        If sh.PortName = scanport Then
                            targethub = sh
                        End If
                    Next

                    If targethub Is Nothing Then
                        If scanport.Contains(":") Then
                            Dim hubprops = scanport.Split(":"c)
                            targethub = New SensorHub(hubprops(0), Integer.Parse(hubprops(1)))
                        Else
                            targethub = New SensorHub(scanport)
                        End If

                        If Await Task.Run(Function()
                                              Try
                                                  targethub.Open()
                                                  Return True
                                              Catch ex As Exception
                                                  Return False
                                              End Try
                                          End Function) = False Then
                            targethub = Nothing
                        End If
                    End If

                    If targethub IsNot Nothing Then
                        ' IsCapturing is set before capture so the per-sensor loops of later ticks
                        ' skip sensors on this hub while CaptureSlaves runs on the thread pool; a
                        ' hub already capturing is passed over.
                        If Not targethub.IsCapturing Then
                            targethub.IsCapturing = True
                            Await Task.Run(Sub()
                                               Try
                                                   targethub.CaptureSlaves(disconsensors)
                                               Catch ex As Exception

                                               End Try
                                           End Sub)
                            targethub.IsCapturing = False

                            SyncLock sensorhubslock
                                ' HubTypes?.Count gives Nothing when HubTypes is Nothing, and If
                                ' treats such a comparison as False, so only the last branch can
                                ' apply then.
                                If targethub.HubTypes?.Count > 0 And Not sensorhubs.Contains(targethub) Then
                                    ' Sensors a newly found hub captured are taken out of
                                    ' disconsensors, so hubs later in this sweep are not handed
                                    ' them again.
                                    For Each s As ISensorBase In targethub.CapturedSlaves
                                        If disconsensors.Contains(s) Then
                                            disconsensors.Remove(s)
                                        End If
                                    Next
                                    sensorhubs.Add(targethub)
                                ElseIf targethub.HubTypes?.Count = 0 And sensorhubs.Contains(targethub) Then
                                    If Not targethub.PortName.Contains(":") Then
                                        sensorhubs.Remove(targethub)
                                    End If
                                ElseIf Not sensorhubs.Contains(targethub) Then
                                    targethub.Close()
                                End If
                            End SyncLock
                        End If
                    End If
                Next

                ' Reset only after a sweep, whether or not anything was recaptured.
                hubdetector_countdown = 5
            End If
        End If

        ' Counting this tick out lets a waiting scan proceed once no other tick is still reading.
        Threading.Interlocked.Decrement(readingsensors)
    End Sub


    ''' <summary>
    ''' One scan result; the Lorrotro broadcast entries fill only Address and Type.
    ''' </summary>
    Public Structure SlaveSensor
        Public Address As Integer
        Public Serial As String
        Public Type As SensorTypes
    End Structure
End Module
