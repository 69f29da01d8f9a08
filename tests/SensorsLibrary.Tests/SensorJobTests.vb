Imports System.IO

' One test per sensor job, through the running sensor service: a hub and a sensor are added as
' the program adds them, the timer's sweep finds the sensor on its hub, and its readings come in.

Public Class DepthmeterTests
    <Fact>
    Public Async Function DepthmeterReadsPressureAndTemperatureAndIsLostWhenItStopsAnswering() As Task
        ' Start returns at once when an earlier test has already started the service, so every
        ' test can call it first.
        Start()
        ' The peer answers at Keller address 3 with the pressure and temperature that the
        ' assertions below expect.
        Using peer As New KellerPeer(3, 2.5F, 14.5F)
            Dim hub = SM_AddSensorHub("127.0.0.1", peer.Port)
            Dim dm = SM_AddDepthmeter(3)
            Try
                ' Waiting on the temperature as well as the status means a reading has come in
                ' before the pressure is compared.
                Assert.True(Await WaitFor(Function() dm.Status = DeviceStatus.Active AndAlso dm.Temperature = 14.5))
                Assert.Equal(2.5, dm.Pressure, 5)
                Assert.Same(hub, dm.Master)

                ' Once the peer stops answering, the sensor must turn Lost within WaitFor's
                ' default thirty seconds.
                peer.Silent = True
                Assert.True(Await WaitFor(Function() dm.Status = DeviceStatus.Lost))
            Finally
                ' Removing the sensor and the hub in Finally leaves the shared SM_* lists as the
                ' next test expects them, even after a failed assertion.
                SM_RemoveDepthmeter(dm)
                SM_RemoveSensorHub(hub.PortName)
            End Try
        End Using
    End Function
End Class

Public Class GasAnalyzerTests
    <Fact>
    Public Async Function SatSystemsAnalyzerGivesFourValuesWithTheirUnits() As Task
        Start()
        Using peer As New RtuPeer(7)
            ' Each float takes two input registers. The assertions expect the one at 0 as Value1
            ' and the one at 6 as Value4.
            RtuPeer.SetFloat(peer.Inputs(7), 0, 20.9F)
            RtuPeer.SetFloat(peer.Inputs(7), 6, 31.5F)
            peer.Inputs(7)(8) = 3
            peer.Inputs(7)(11) = 1
            Dim hub = SM_AddSensorHub("127.0.0.1", peer.Port)
            Dim ga = SM_AddGasAnalyzer(7)
            Try
                Assert.Equal(SensorTypes.SatSystems, ga.Type)
                Assert.True(Await WaitFor(Function() ga.Status = DeviceStatus.Active))
                ' Five decimals of tolerance are needed because 20.9F widened to Double is not
                ' exactly 20.9.
                Assert.Equal(20.9, ga.Value1, 5)
                Assert.Equal("pO2", ga.Unit1)
                Assert.Equal(31.5, ga.Value4, 5)
                Assert.Equal("°C", ga.Unit4)
            Finally
                SM_RemoveGasAnalyzer(ga)
                SM_RemoveSensorHub(hub.PortName)
            End Try
        End Using
    End Function

    <Fact>
    Public Async Function LorrotroUnitIsFoundByItsBroadcastAndRead() As Task
        Start()
        Dim listener As New LorrotroBroadcast With {.Active = True}
        Using peer As New LorrotroPeer("127.0.0.2", "SDA0107")
            Try
                ' The peer's broadcast is repeated on every poll until the listener holds a
                ' reading from address 107, the number in the unit name SDA0107.
                Assert.True(Await WaitFor(Function()
                                              peer.Broadcast(20.5, "oxygen", "percent", 1013)
                                              ' The listener's readings are read under its lock,
                                              ' since the listener fills them while the test
                                              ' polls.
                                              SyncLock listener.ReadingsLock
                                                  Return listener.Readings.Values.Any(Function(r) r.Address = 107)
                                              End SyncLock
                                          End Function))
                ' The analyzer is added only once its broadcast has been seen, and it is then
                ' expected to have the Lorrotro type.
                Dim ga = SM_AddGasAnalyzer(107)
                Try
                    Assert.Equal(SensorTypes.Lorrotro, ga.Type)
                    Assert.True(Await WaitFor(Function() ga.Status = DeviceStatus.Active))
                    Assert.Equal(20.5, ga.Value1)
                    ' The broadcast's "oxygen" and "percent" come out as the unit "% O2", and 1013
                    ' comes out as the second value in mbar.
                    Assert.Equal("% O2", ga.Unit1)
                    Assert.Equal(1013, ga.Value2)
                    Assert.Equal("mbar", ga.Unit2)
                Finally
                    SM_RemoveGasAnalyzer(ga)
                End Try
            Finally
                ' Set inactive in Finally so that later tests do not start with the listener
                ' active.
                listener.Active = False
            End Try
        End Using
    End Function
End Class

Public Class ModbusTests
    <Fact>
    Public Async Function ModbusDeviceIsInitialisedPolledAndLoggedToCsv() As Task
        Start()
        ' The trailing separator lets the CSV path below be built by plain concatenation.
        Dim rawfolder = Path.Combine(Path.GetDirectoryName(SaveFile), "raw") & Path.DirectorySeparatorChar
        SM_RawData = rawfolder
        Using peer As New RtuPeer(5)
            ' &H10 is register 16, the address the Flow parameter gives as the hex string "0x10";
            ' Setpoint's "32" is decimal.
            RtuPeer.SetFloat(peer.Holding(5), &H10, 10.0F)
            Dim mb = SM_AddModbus(5, "Pump")
            mb.Parameters.Add(New Modbus.Parameter With {.Name = "Flow", .Type = "Holding Register", .Address = "0x10", .Repres = Modbus.Representation.Single32BitFloat,
                                                         .Attrib = Modbus.Attribute.Read, .Scale = 1, .Precis = 1, .UnitAppend = "l/min"})
            ' Readings are added in the same order and with the same addresses as the parameters,
            ' so Readings(0) belongs to Flow.
            mb.Readings.Add(New Modbus.Reading With {._address = "0x10"})
            mb.Parameters.Add(New Modbus.Parameter With {.Name = "Setpoint", .Address = "32", .Repres = Modbus.Representation.Unsigned16BitInteger,
                                                         .Attrib = Modbus.Attribute.InitWrite, .InitVal = 2002, .Scale = 1})
            mb.Readings.Add(New Modbus.Reading With {._address = "32"})
            Dim hub = SM_AddSensorHub("127.0.0.1", peer.Port)
            ' There is one CSV per day and device: today's date, then the device's address 5.
            Dim csv = rawfolder & Now.ToString("yyyy-MM-dd") & "_Sensor_Modbus_5.csv"
            Try
                Assert.True(Await WaitFor(Function() mb.Status = DeviceStatus.Active AndAlso File.Exists(csv)))
                Assert.Equal(CUShort(2002), peer.Holding(5)(32))
                Assert.Equal(Modbus.State.Valid, mb.Readings(0).State)
                Assert.Equal("10.0", mb.Readings(0).Value)
                Dim lines = File.ReadAllLines(csv)
                ' Each parameter gets a raw column and a formatted column. The unit appears in
                ' parentheses only for Flow, the one with UnitAppend.
                Assert.Equal("Date,Timestamp,Flow (l/min) [Raw bytes],Flow (l/min) [Formatted],Setpoint [Raw bytes],Setpoint [Formatted]", lines(0))
                ' 41200000 is the raw register content of 10.0F, and 07D2 is 2002 in hex.
                Assert.EndsWith(",41200000,10.0,07D2,2002", lines(1))
            Finally
                SM_RemoveModbus(mb)
                SM_RemoveSensorHub(hub.PortName)
            End Try
        End Using
    End Function

    <Fact>
    Public Async Function WithoutLicenceTheScanFindsNoLicensedSensor() As Task
        Start()
        Using peer As New RtuPeer(5)
            Dim hub = SM_AddSensorHub("127.0.0.1", peer.Port)
            Try
                ' The service runs unlicensed in the tests, so even with a Modbus peer on the hub
                ' the scan is expected to find nothing, yet still report full progress.
                Dim found = Await SM_ScanForSensors_Async({SensorTypes.Modbus, SensorTypes.SatSystems, SensorTypes.Lorrotro, SensorTypes.NmeaPos, SensorTypes.Cygnus})
                Assert.Empty(found)
                Assert.False(SM_Unlocked_Lorrotro)
                Assert.Equal(100, SM_ScanningData.ScanProgress)
            Finally
                SM_RemoveSensorHub(hub.PortName)
            End Try
        End Using
    End Function
End Class

Public Class PositioningDeviceTests
    <Fact>
    Public Async Function PositioningDeviceTakesPositionSatellitesAndTimeFromNmea() As Task
        Start()
        Using peer As New NmeaPeer With {.Latitude = 37.66066498, .Longitude = -122.14667778}
            Dim hub = SM_AddSensorHub("127.0.0.1", peer.Port)
            Dim pd = SM_AddPositioningDevice(hub.PortName)
            Try
                ' Waiting for eight satellites as well means the satellite data has arrived, not
                ' just the first position.
                Assert.True(Await WaitFor(Function() pd.Status = DeviceStatus.Active AndAlso pd.Satellites.SatellitesCount = 8))
                Assert.Equal(37.66066498, pd.FixedData.Latitude, 6)
                Assert.Equal(-122.14667778, pd.FixedData.Longitude, 6)
                Assert.Equal(2.836F, pd.FixedData.Hdop)
                Assert.Equal(12, pd.Precision.Satellites.Length)
                ' Only the date is compared, since the time of day keeps changing.
                Assert.Equal(Date.UtcNow.Date, pd.TimeDate.UtcTime.Date)
            Finally
                SM_RemovePositioningDevice(pd)
                SM_RemoveSensorHub(hub.PortName)
            End Try
        End Using
    End Function
End Class

Public Class ThicknessGaugeTests
    <Fact>
    Public Async Function ThicknessGaugeGivesThicknessAndEchoCount() As Task
        Start()
        ' Status &H8 and digits "125" match the packet decoded in the protocol tests, hence the
        ' expected 12.5 and strength 2.
        Using peer As New CygnusPeer With {.Status = &H8, .Digits = "125"}
            Dim hub = SM_AddSensorHub("127.0.0.1", peer.Port)
            Dim tg = SM_AddThicknessGauge(-1)
            Try
                Assert.True(Await WaitFor(Function() tg.Status = DeviceStatus.Active AndAlso Not Double.IsNaN(tg.Value)))
                Assert.Equal(12.5, tg.Value, 6)
                Assert.Equal(2, tg.Strength)
            Finally
                SM_RemoveThicknessGauge(tg)
                SM_RemoveSensorHub(hub.PortName)
            End Try
        End Using
    End Function
End Class

Public Class SensorListTests
    <Fact>
    Public Async Function SensorListIsSavedAndLoadedBack() As Task
        Start()
        Dim mb = SM_AddModbus(9, "Compressor")
        mb.Parameters.Add(New Modbus.Parameter With {.Name = "Pressure", .Address = "0x20", .Repres = Modbus.Representation.Single32BitFloat,
                                                     .Endian = Modbus.Endianness.LittleEndianByteSwapped, .Attrib = Modbus.Attribute.InitRead, .Scale = 0.1})
        ' Each change is passed through SM_Update* before the file is read back.
        SM_UpdateModbus(mb)
        Dim dm = SM_AddDepthmeter(12, "Bell")
        dm.SurfaceReference = 1.013
        SM_UpdateDepthmeter(dm)
        Dim hub = SM_AddSensorHub("127.0.0.1", 1)
        Try
            ' Read as the next start reads it; the other tests may be writing the file meanwhile.
            Dim saved As New XmlFile_Sensors(Nothing, SaveFile)
            Assert.True(Await WaitFor(Function()
                                          ' The file is reloaded on every poll so each try sees it
                                          ' as currently written, and the wait is limited to five
                                          ' seconds.
                                          saved.LoadXmlDocument()
                                          Return saved.GetAllSensorHubs.Contains("127.0.0.1:1")
                                      End Function, 5))
            Dim sensors = saved.GetAllSensors

            Dim mb2 = CType(sensors.Single(Function(s) s.ID = mb.ID), IModbus)
            Assert.Equal("Compressor", mb2.DeviceName)
            Assert.Equal(9, mb2.Address)
            Dim p = mb2.Parameters.Single
            Assert.Equal(Modbus.Endianness.LittleEndianByteSwapped, p.Endian)
            Assert.Equal(Modbus.Attribute.InitRead, p.Attrib)
            Assert.Equal(0.1, p.Scale)

            Dim dm2 = CType(sensors.Single(Function(s) s.ID = dm.ID), IDepthmeter)
            Assert.Equal("Bell", dm2.DeviceName)
            Assert.Equal(1.013, dm2.SurfaceReference)
        Finally
            SM_RemoveModbus(mb)
            SM_RemoveDepthmeter(dm)
            SM_RemoveSensorHub(hub.PortName)
        End Try
    End Function
End Class
