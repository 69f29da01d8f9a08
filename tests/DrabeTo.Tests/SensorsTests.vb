Imports System.Globalization
Imports System.Threading
Imports DecoLibrary
Imports DrabeTo

''' <summary>
''' The sensors menu's pages and view models with the sensor service running and stand-in devices
''' on loopback: a hub and a sensor are added through the pages as the user adds them.
''' </summary>
Public Class SensorsTests

    ''' <summary>
    ''' Settings as Config starts them (its constructor needs WPF): the default language.
    ''' </summary>
    Friend Shared Sub DefaultSettings()
        ' The type lock serialises the check-then-set on global settings across tests running in
        ' parallel. GetUninitializedObject skips Config's constructor, so _strings is still empty
        ' and is set by reflection to the English LanguageStrings.
        SyncLock GetType(SensorsTests)
            If A.AppState.GetAPP_Settings Is Nothing Then A.AppState.Settings = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Config)), Config)
            If A.AppState.GetAPP_Settings.Strings Is Nothing Then
                GetType(Config).GetField("_strings", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(A.AppState.GetAPP_Settings, New LanguageStrings)
            End If
        End SyncLock
        ' Start runs on every call, outside the lock, after the settings and strings are in place.
        Start()
    End Sub

    <Fact>
    Public Sub WithoutLicence_TheGasGpsGaugeAndModbusPagesAreLocked()
        DefaultSettings()
        Dim menu As New SensorsMenu_ViewModel
        ' Assert.Equal compares sequences, so the locked pages must come in the order of
        ' menu.Pages, not merely as the same set.
        Dim locked = menu.Pages.Where(Function(p) p.PageIsLocked).Select(Function(p) p.GetType).ToArray
        Assert.Equal({GetType(SensorsPage_GasAnalyzers_ViewModel), GetType(SensorsPage_PositioningDevice_ViewModel),
                      GetType(SensorsPage_ThicknessGauges_ViewModel), GetType(SensorsPage_Modbus_ViewModel)}, locked)
    End Sub

    <Fact>
    Public Async Function DepthmeterAdded_IsReadAndShownInTheChosenUnit() As Task
        DefaultSettings()
        Dim menu As New SensorsMenu_ViewModel
        ' The peer answers on loopback as device 4, the address added below, and 2.5 is the
        ' reading the test expects in Reading1.
        Using peer As New KellerPeer(4, 2.5F, 12.0F)
            ' The hub must exist before a sensor on it can be added: the virtual ports page
            ' registers the loopback peer as a hub, then the depthmeters page adds address 4.
            Assert.True(menu.Pages.OfType(Of SensorsPage_VirtualPorts_ViewModel).Single.Add("127.0.0.1:" & peer.Port))
            Assert.True(menu.Pages.OfType(Of SensorsPage_Depthmeters_ViewModel).Single.Add("4"))
            Dim vm = DS.DS_Depthmeters.Single(Function(d) d.DeviceAddress = "4")
            Try
                Assert.True(Await WaitFor(Function() vm.IsActive))
                ' The expected text is formatted with the current culture, as ToString is, so the
                ' comparison holds under any culture.
                Assert.Equal(2.5.ToString, vm.Reading1)
                Dim reference As New WndSetDmReference_ViewModel(vm.DepthMeter) With {.ReferenceText = 1.0.ToString}
                Assert.True(reference.Apply())
                Assert.Equal(1.0.ToString, vm.ReferenceReading)

                vm.DepthUnit = DepthUnit.MSW
                ' With a reading of 2.5 and a reference of 1.0, the difference is 1.5 bar. It is
                ' checked as 1.5 × Core.BarToMSWConverter after parsing ResultingData, to 3
                ' decimals.
                Assert.Equal(1.5 * Core.BarToMSWConverter, Double.Parse(vm.ResultingData), 3)
                Assert.Equal("[MSW]", vm.ResultingDataUnit)
                vm.DepthUnit = DepthUnit.FSW
                Assert.Equal(1.5 * Core.BarToFSWConverter, Double.Parse(vm.ResultingData), 3)
            Finally
                ' The sensor is removed before its hub, so the shared DS lists and the saved
                ' sensor list keep neither for other tests.
                menu.Pages.OfType(Of SensorsPage_Depthmeters_ViewModel).Single.RemoveItem(vm)
                SM_RemoveSensorHub("127.0.0.1:" & peer.Port)
            End Try
        End Using
    End Function

    <Fact>
    Public Async Function ReferenceTakenFromAReading_IsInTheSensorListLoadedAgain() As Task
        DefaultSettings()
        Dim menu As New SensorsMenu_ViewModel
        ' A different address from the other depthmeter test keeps the Single lookup in
        ' DS.DS_Depthmeters unambiguous.
        Using peer As New KellerPeer(5, 1.5F, 12.0F)
            menu.Pages.OfType(Of SensorsPage_VirtualPorts_ViewModel).Single.Add("127.0.0.1:" & peer.Port)
            Dim page = menu.Pages.OfType(Of SensorsPage_Depthmeters_ViewModel).Single
            Assert.True(page.Add("5"))
            Dim vm = DS.DS_Depthmeters.Single(Function(d) d.DeviceAddress = "5")
            Try
                Assert.True(Await WaitFor(Function() vm.IsActive))
                Dim reference As New WndSetDmReference_ViewModel(vm.DepthMeter)
                ' The command takes the current 1.5 reading as the surface reference. The check
                ' below looks for it in the saved sensor file, not in memory.
                reference.TakeReadingCommand.Execute(Nothing)

                Dim saved As New XmlFile_Sensors(Nothing, SaveFile)
                ' Each poll reloads the XML from SaveFile, since the save may land after the
                ' command returns. The wait ends once the stored SurfaceReference reads 1.5; this
                ' wait is passed a longer argument than the default.
                Assert.True(Await WaitFor(Function()
                                              saved.LoadXmlDocument()
                                              Return CType(saved.GetAllSensors.Single(Function(s) s.ID = vm.DepthMeter.ID), IDepthmeter).SurfaceReference = 1.5
                                          End Function, 10))
            Finally
                page.RemoveItem(vm)
                SM_RemoveSensorHub("127.0.0.1:" & peer.Port)
            End Try
        End Using
    End Function

    <Fact>
    Public Async Function GasAnalyzerAdded_ShowsItsReadingsWithTheirUnits() As Task
        DefaultSettings()
        Dim menu As New SensorsMenu_ViewModel
        Using peer As New RtuPeer(8)
            ' Unit 8's input registers are set before the hub is added, so the first poll already
            ' finds them. Floats at offsets 0 and 2 hold 20.5 and 0.25, and registers 8 and 9 hold
            ' 4 and 2.
            RtuPeer.SetFloat(peer.Inputs(8), 0, 20.5F)
            RtuPeer.SetFloat(peer.Inputs(8), 2, 0.25F)
            peer.Inputs(8)(8) = 4
            peer.Inputs(8)(9) = 2
            menu.Pages.OfType(Of SensorsPage_VirtualPorts_ViewModel).Single.Add("127.0.0.1:" & peer.Port)
            Dim page = menu.Pages.OfType(Of SensorsPage_GasAnalyzers_ViewModel).Single
            Assert.True(page.Add("8"))
            Dim vm = DS.DS_GasAnalyzers.Single(Function(g) g.DeviceAddress = "8")
            Try
                ' Until the device has answered, Reading1 shows the LL_NA resource text.
                Assert.Equal(DrabeTo.My.Resources.LL_NA, vm.Reading1)
                Assert.True(Await WaitFor(Function() vm.IsActive))
                Assert.Equal(20.5.ToString, vm.Reading1)
                Assert.Equal("ppO2", vm.Unit1)
                Assert.Equal(0.25.ToString, vm.Reading2)
                Assert.Equal("pH2", vm.Unit2)
            Finally
                page.RemoveItem(vm)
                SM_RemoveSensorHub("127.0.0.1:" & peer.Port)
            End Try
        End Using
    End Function

    <Fact>
    Public Sub ModbusDeviceRenamed_IsStillThereWhenTheSensorListIsLoadedAgain()
        DefaultSettings()
        ' The Modbus device is added directly with address 11; no hub or peer is involved.
        Dim vm As New Modbus_ViewModel(SM_AddModbus(11))
        Try
            vm.DeviceName = "Winch"
            ' The rename is pushed through SM_UpdateModbus before the sensor file is read back.
            SM_UpdateModbus(vm.Modbus)

            Dim saved As New XmlFile_Sensors(Nothing, SaveFile)
            saved.LoadXmlDocument()
            ' A fresh view model is built on the sensor read from the file, so the name and
            ' address checked come from the saved XML and not from the live object.
            Dim reloaded As New Modbus_ViewModel(CType(saved.GetAllSensors.Single(Function(s) s.ID = vm.Modbus.ID), IModbus))
            Assert.Equal("Winch", reloaded.DeviceName)
            Assert.Equal("11", reloaded.DeviceAddress)
        Finally
            SM_RemoveModbus(vm.Modbus)
        End Try
    End Sub

End Class

''' <summary>
''' Sets the process-wide default thread culture for the length of the test and restores it in the
''' Finally.
''' </summary>
Public Class PositioningDeviceCultureTests

    <Fact>
    Public Async Function PositionIsReadTheSameUnderAGermanCulture() As Task
        SensorsTests.DefaultSettings()
        Dim menu As New SensorsMenu_ViewModel
        Dim culture = CultureInfo.DefaultThreadCurrentCulture
        ' DefaultThreadCurrentCulture applies to threads that do not set their own culture. The
        ' NewReading handler records the culture of the thread raising the reading, and the first
        ' one is expected to be de-DE.
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("de-DE")
        Using peer As New NmeaPeer With {.Latitude = 43.29, .Longitude = 5.37, .Hdop = 1.25}
            Dim hub = "127.0.0.1:" & peer.Port
            menu.Pages.OfType(Of SensorsPage_VirtualPorts_ViewModel).Single.Add(hub)
            Dim page = menu.Pages.OfType(Of SensorsPage_PositioningDevice_ViewModel).Single
            ' The positioning device is added by its hub address rather than a numeric one, and is
            ' found again through Serial = hub.
            Assert.True(page.Add(hub))
            Dim vm = DS.DS_PositioningDevices.Single(Function(p) p.PositioningDevice.Serial = hub)
            Dim cultures As New List(Of String)
            AddHandler vm.PositioningDevice.NewReading, Sub(s, e) cultures.Add(Thread.CurrentThread.CurrentCulture.Name)
            Try
                Assert.True(Await WaitFor(Function() vm.IsActive AndAlso cultures.Count > 0))
                Assert.Equal("de-DE", cultures(0))
                ' Latitude and longitude are compared as numbers to 5 decimals. A reading parsed
                ' with the German decimal comma would show up here as a wrong value.
                Assert.Equal(43.29, vm.Latitude, 5)
                Assert.Equal(5.37, vm.Longitude, 5)
                Assert.Equal(1.25F, vm.PositioningDevice.FixedData.Hdop)
                ' The receiver's GSA dilution of precision is 1.0: a fix at its best.
                Assert.EndsWith(" " & DrabeTo.My.Resources.LL_Excellent & 1.25F.ToString & DrabeTo.My.Resources.LL_meters, vm.Precision)
                Assert.Equal(0.053F, vm.PositioningDevice.SpecificData.KnotsSpeed)
            Finally
                ' The culture is restored first in the cleanup, so later tests in the process do
                ' not run under de-DE if the removals throw.
                CultureInfo.DefaultThreadCurrentCulture = culture
                page.RemoveItem(vm)
                SM_RemoveSensorHub(hub)
            End Try
        End Using
    End Function

End Class
