' Listens for XML sensor broadcasts on sixteen UDP ports, 900 to 915, and turns each datagram into
' a GasAnalyzer_Data. The latest reading from each sender IP is kept in a shared dictionary.
' Setting Active to True opens the sockets and arms an asynchronous receive on each one. Each
' callback parses its datagram and resolves a numeric address, either from the earlier entry for
' that IP or by asking the sender over TCP for its serial number. It then stores the reading and
' re-arms its own socket. Readings drops entries older than ten seconds before returning the
' dictionary, and the nested classes give the XML shapes that deserialization expects.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml.Serialization
Imports System.IO
Public Class LorrotroBroadcast

    ''' <summary>
    ''' Checked by every receive callback, so once this is False a completing receive returns
    ''' without re-arming its socket.
    ''' </summary>
    Private _active As Boolean = False
    ''' <summary>
    ''' Sixteen slots (indices 0 to 15). Slot n listens on UDP port 900 + n, and n travels as the
    ''' async state, so the callback knows which socket completed and which port it serves.
    ''' </summary>
    Private sockets As UdpClient() = New UdpClient(15) {}
    ''' <summary>
    ''' Every read or write of _readings in this class happens inside SyncLock on this object,
    ''' because receive callbacks run on pool threads at the same time as callers of Readings and
    ''' Active.
    ''' </summary>
    ReadOnly Property ReadingsLock As New Object
    ''' <summary>
    ''' Shared, so every instance of this class reads and writes the same map of sender IP to latest
    ''' reading.
    ''' </summary>
    Shared ReadOnly _readings As Dictionary(Of IPAddress, GasAnalyzer_Data) = New Dictionary(Of IPAddress, GasAnalyzer_Data)
    Property Active As Boolean
        Get
            Return _active
        End Get
        Set(value As Boolean)
            ' Only a real change of state acts, so setting True twice does not try to bind the
            ' ports a second time.
            If value <> _active Then
                ' Set before the sockets are closed so that callbacks completed by the close see
                ' False and stop instead of re-arming.
                _active = value
                If value = False Then
                    'close sockets
                    For Each socket In sockets
                        ' Null-conditional because a slot whose port never bound is still Nothing.
                        socket?.Close()
                    Next
                    'flush outdated readings
                    SyncLock ReadingsLock
                        ' Cleared on deactivation so stale readings and their learned addresses
                        ' are not reused after the next activation.
                        _readings.Clear()
                    End SyncLock
                Else
                    'open sockets
                    For soc = 0 To 15
                        ' A port that fails to bind is skipped without notice; the remaining ports
                        ' still open.
                        Try
                            sockets(soc) = New UdpClient(900 + soc) With {.EnableBroadcast = True}
                            ' The slot index is the async state, which LorrotroBroadcastReceive
                            ' uses both to pick the socket and to rebuild the port number.
                            sockets(soc).BeginReceive(New AsyncCallback(AddressOf LorrotroBroadcastReceive), soc)
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets sensor readings as a map by IP address
    ''' </summary>
    Friend ReadOnly Property Readings() As Dictionary(Of IPAddress, GasAnalyzer_Data)
        Get
            'flush outdated readings
            Dim outdated As New List(Of IPAddress)
            SyncLock ReadingsLock
                For Each record In _readings
                    Dim data = record.Value
                    ' Example: a reading stamped 12:00:00 is removed by any read after 12:00:10.
                    ' Entries are only aged out here, not by the receive path.
                    If data.Date.AddSeconds(10) < Now Then outdated.Add(record.Key)
                Next
                ' Removal happens after the enumeration because changing a Dictionary while a For
                ' Each runs over it throws.
                outdated.ForEach(Sub(add) _readings.Remove(add))

                ' Returns the shared dictionary instance itself after pruning.
                Return _readings
            End SyncLock
        End Get
    End Property
    ''' <summary>
    ''' Builds a display label from the unit followed by a short gas symbol. Examples: ("Oxygen",
    ''' "Percent") gives "% O2", ("Pressure", "msw") gives "MSW", ("None", "Bar") gives "bar", and
    ''' an unlisted measurand "Argon" with unit "PPM" gives "ppm Argon".
    ''' </summary>
    Friend Function LorrotroUnitFormat(ByVal measurand As String, ByVal unit As String) As String
        Dim result As String
        Select Case unit.ToLower
            Case "msw" : result = "MSW"
            Case "percent" : result = "%"
            Case Else : result = unit.ToLower
        End Select
        Select Case measurand.ToLower
            Case "none"
            Case "carbondioxide" : result &= " CO2"
            Case "carbonmonoxide" : result &= " CO"
            Case "helium" : result &= " He"
            Case "oxygen" : result &= " O2"
            Case "pressure"
            Case Else : result &= " " & measurand
        End Select
        Return result
    End Function
    ''' <summary>
    ''' Tries a TCP connection with a one-second limit and returns the connected client, or Nothing
    ''' on timeout or error. The client is closed in the failing case so the socket is not left
    ''' open.
    ''' </summary>
    Private Shared Function ConnectClient(ByVal address As IPAddress, ByVal port As Integer) As TcpClient
        Dim client As New TcpClient
        Try
            ' Wait returns False on timeout; a refused connection surfaces as an exception from
            ' Wait and lands in the Catch.
            If client.ConnectAsync(address, port).Wait(1000) Then Return client
        Catch ex As Exception

        End Try
        client.Close()
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs once per received datagram on the socket whose index is in AsyncState, and always
    ''' re-arms that socket unless receiving itself failed.
    ''' </summary>
    Friend Sub LorrotroBroadcastReceive(ByVal result As IAsyncResult)
        If _active Then
            'get data
            Dim ep As New IPEndPoint(IPAddress.Any, 900 + CInt(result.AsyncState))
            Dim data As Byte()
            Dim gad As GasAnalyzer_Data = Nothing
            Try
                ' Once the socket has been closed, EndReceive throws. The Exit Sub then leaves
                ' this socket un-armed, which is how deactivation stops each listener.
                data = sockets(result.AsyncState).EndReceive(result, ep)
            Catch ex As Exception
                Exit Sub
            End Try
            'parse data
            Try
                ' This instance is replaced by the deserialized one below.
                Dim receivedLorrotroMessage As New LorrotroBroadcastMessage.NetworkSensorData
                Dim mySerializer As New XmlSerializer(GetType(LorrotroBroadcastMessage.NetworkSensorData))
                ' The whole datagram is read as UTF-8 XML. Malformed XML throws into the outer
                ' Catch, which drops the datagram but still re-arms the socket.
                Using adRead As StringReader = New StringReader(Encoding.UTF8.GetString(data))
                    receivedLorrotroMessage = CType(mySerializer.Deserialize(adRead), LorrotroBroadcastMessage.NetworkSensorData)
                    ' -1 means no address is known yet for this reading; the steps below try to
                    ' replace it.
                    gad.Address = -1
                    gad.Date = Now
                    gad.Value1 = receivedLorrotroMessage.WorkingReading
                    gad.Unit1 = LorrotroUnitFormat(receivedLorrotroMessage.SensorMeasurand, receivedLorrotroMessage.WorkingUnits)
                    ' For any measurand other than "none", the pressure in mbar is attached as the
                    ' second value.
                    If receivedLorrotroMessage.SensorMeasurand.ToLower <> "none" Then
                        gad.Value2 = receivedLorrotroMessage.PressureMbar
                        gad.Unit2 = "mbar"
                    End If

                End Using
                'set address
                SyncLock ReadingsLock
                    Try
                        ' Reuses the address learned earlier for this IP, so the TCP lookup only
                        ' runs for a new sender or after its entry was removed by Readings or by
                        ' deactivation.
                        If _readings.ContainsKey(ep.Address) Then gad.Address = _readings.Item(ep.Address).Address
                    Catch ex As Exception

                    End Try
                End SyncLock
                'no address, get it from the SN
                If gad.Address = -1 Then
                    ' Left at defaults when no TCP reply is parsed, so SerialNumber stays Nothing
                    ' and the address check below is skipped.
                    Dim message As New LorrotroBroadcastMessage.SDADatagram
                    mySerializer = New XmlSerializer(GetType(LorrotroBroadcastMessage.SDADatagram))
                    Using tcpClient As TcpClient = If(ConnectClient(ep.Address, 5021), ConnectClient(ep.Address, 900))

                        ' Port 900 is tried only if port 5021 fails or takes more than 1 s.
                        ' That can block this callback for about 2 s, and this socket is not
                        ' re-armed until it returns.
                        If tcpClient IsNot Nothing Then
                            If tcpClient.Connected Then
                                ' Request and reply exchange: "DataReq" is sent, the reply is read
                                ' and parsed as an SDADatagram, then "RemClient" is sent.
                                Dim request = Encoding.UTF8.GetBytes("DataReq")

                                Using s = tcpClient.GetStream
                                    ' The reply may exceed this 2048-byte buffer; the loop appends
                                    ' chunks to a MemoryStream until no more data is pending.
                                    Dim read(2047) As Byte
                                    s.Write(request, 0, request.Length)
                                    s.Flush()

                                    Using sread As New MemoryStream
                                        Do
                                            ' The first Read blocks until bytes arrive. After each
                                            ' chunk the loop waits 50 ms and stops as soon as
                                            ' nothing is pending, so the reply is taken as
                                            ' complete at the first pause of that length.
                                            Dim count = s.Read(read, 0, read.Length)
                                            sread.Write(read, 0, count)
                                            Thread.Sleep(50)
                                        Loop While s.DataAvailable

                                        ' The bytes collected so far are parsed as one XML
                                        ' document; a partial or malformed reply throws and the
                                        ' reading is not stored.
                                        Using adRead As StringReader = New StringReader(Encoding.UTF8.GetString(sread.ToArray, 0, sread.Length))
                                            message = CType(mySerializer.Deserialize(adRead), LorrotroBroadcastMessage.SDADatagram)
                                        End Using
                                    End Using

                                    ' Sent only after the reply has been read and parsed.
                                    request = Encoding.UTF8.GetBytes("RemClient")

                                    s.Write(request, 0, request.Length)

                                    s.Flush()
                                End Using

                            End If
                        Else
                            ' Neither port connected: Exit Try skips storing the reading, so
                            ' nothing is kept for this IP and the next datagram from it tries the
                            ' lookup again.
                            Exit Try
                        End If
                    End Using
                    ' Example: serial "SDA123" gives address 123. A serial without a leading
                    ' "SDA", or Nothing, keeps -1; Nothing makes the comparison Nothing, which If
                    ' treats as False. A non-numeric rest makes Parse throw and the reading is
                    ' dropped.
                    If (message.SerialNumber?.IndexOf("SDA")) = 0 Then gad.Address = Int32.Parse(message.SerialNumber.Remove(0, 3))
                End If
                SyncLock ReadingsLock
                    ' Adds or replaces the entry for this IP. A stored -1 is copied forward on the
                    ' next datagram, which triggers the TCP lookup again.
                    _readings.Item(ep.Address) = gad
                End SyncLock
            Catch ex As Exception

            End Try
            'listen again
            Try
                ' Re-armed per socket, so a slow lookup on one port delays only that port's next
                ' datagram.
                sockets(result.AsyncState).BeginReceive(New AsyncCallback(AddressOf LorrotroBroadcastReceive), result.AsyncState)
            Catch ex As Exception

            End Try
        End If
    End Sub
	''' <summary>
	''' XML shapes for the two messages: NetworkSensorData is the UDP broadcast payload and
	''' SDADatagram is the TCP reply. Element names follow the property names. The receive path
	''' reads only WorkingReading, SensorMeasurand, WorkingUnits, PressureMbar and SerialNumber.
	''' </summary>
	Public Class LorrotroBroadcastMessage
        <XmlRoot()> Public Class NetworkAlarm
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
            <XmlElement()> Public Property Name() As String
            <XmlElement()> Public Property Setpoint() As Double
            <XmlElement()> Public Property Direction() As String
        End Class
        <XmlRoot()> Public Class NetworkAlarmList
            ''' <summary>
            ''' XmlElement on a List makes each repeated NetworkAlarm element an item, with no
            ''' wrapping list element.
            ''' </summary>
            <XmlElement()> Public Property NetworkAlarm() As List(Of NetworkAlarm)
        End Class
        <XmlRoot()> Public Class DatagramNetworkAlarmData
            <XmlElement()> Public Property NetworkAlarmList() As NetworkAlarmList
            <XmlElement()> Public Property IsLatchingEnabled() As Boolean
        End Class
        ''' <summary>
        ''' This class and each fault state below carry the same three flags: active, acknowledged
        ''' and changed.
        ''' </summary>
        <XmlRoot()> Public Class CommsFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class InternalCommsFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class GeneralFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class FatalErrorState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class SensorRangeFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class MonitorUnderRangeFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class PowerFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class LampFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class PidFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class CrcFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class TemperatureFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class CalibrationFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class NoOxygenSubscriberFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class BadOxygenSubscriberFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class NoPressureSubscriberFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        <XmlRoot()> Public Class BadPressureSubscriberFaultState
            <XmlElement()> Public Property IsActive() As Boolean
            <XmlElement()> Public Property IsAcknowledged() As Boolean
            <XmlElement()> Public Property IsChanged() As Boolean
        End Class
        ''' <summary>
        ''' Groups one state object per fault kind; an element missing from the XML leaves its
        ''' property Nothing.
        ''' </summary>
        <XmlRoot()> Public Class DatagramNetworkSensorStatus
            <XmlElement()> Public Property CommsFaultState() As CommsFaultState
            <XmlElement()> Public Property InternalCommsFaultState() As InternalCommsFaultState
            <XmlElement()> Public Property GeneralFaultState() As GeneralFaultState
            <XmlElement()> Public Property FatalErrorState() As FatalErrorState
            <XmlElement()> Public Property SensorRangeFaultState() As SensorRangeFaultState
            <XmlElement()> Public Property MonitorUnderRangeFaultState() As MonitorUnderRangeFaultState
            <XmlElement()> Public Property PowerFaultState() As PowerFaultState
            <XmlElement()> Public Property LampFaultState() As LampFaultState
            <XmlElement()> Public Property PidFaultState() As PidFaultState
            <XmlElement()> Public Property CrcFaultState() As CrcFaultState
            <XmlElement()> Public Property TemperatureFaultState() As TemperatureFaultState
            <XmlElement()> Public Property CalibrationFaultState() As CalibrationFaultState
            <XmlElement()> Public Property NoOxygenSubscriberFaultState() As NoOxygenSubscriberFaultState
            <XmlElement()> Public Property BadOxygenSubscriberFaultState() As BadOxygenSubscriberFaultState
            <XmlElement()> Public Property NoPressureSubscriberFaultState() As NoPressureSubscriberFaultState
            <XmlElement()> Public Property BadPressureSubscriberFaultState() As BadPressureSubscriberFaultState
        End Class
        ''' <summary>
        ''' With no name given, XmlRoot expects a root element named NetworkSensorData, so a
        ''' broadcast with any other root fails to deserialize.
        ''' </summary>
        <XmlRoot()> Public Class NetworkSensorData
            <XmlElement()> Public Property DatagramNetworkAlarmData() As DatagramNetworkAlarmData
            <XmlElement()> Public Property DisplayDecimalPlaces() As String
            ''' <summary>
            ''' Date elements must be in XML date-time form, or the whole datagram fails to parse.
            ''' </summary>
            <XmlElement()> Public Property CalDueDateTime() As Date
            <XmlElement()> Public Property ChangeDueDate() As Date
            <XmlElement()> Public Property MaxRange() As Integer
            <XmlElement()> Public Property MinRange() As Integer
            <XmlElement()> Public Property IsWarmup() As Boolean
            <XmlElement()> Public Property IsChangeDue() As Boolean
            <XmlElement()> Public Property IsCalibrationDue() As Boolean
            <XmlElement()> Public Property IsBusy() As Boolean
            <XmlElement()> Public Property IsReadingValid() As Boolean
            <XmlElement()> Public Property IsInvalidFlow() As Boolean
            <XmlElement()> Public Property IsInvalidTempAndPressure() As Boolean
            <XmlElement()> Public Property WorkingReading() As Double
            <XmlElement()> Public Property NetworkReading() As Double
            <XmlElement()> Public Property DatagramNetworkSensorStatus() As DatagramNetworkSensorStatus
            <XmlElement()> Public Property SensorMeasurand() As String
            <XmlElement()> Public Property WorkingUnits() As String
            <XmlElement()> Public Property NetworkUnits() As String
            <XmlElement()> Public Property IsReplaceable() As Boolean
            <XmlElement()> Public Property IsCalibratable() As Boolean
            <XmlElement()> Public Property StatusFlags() As Integer
            <XmlElement()> Public Property PressureMbar() As Double
            <XmlElement()> Public Property SendPressure() As Boolean
            <XmlElement()> Public Property OxygenSubscriber() As Boolean
            <XmlElement()> Public Property SendOxygen() As Boolean
            <XmlElement()> Public Property BroadcastSensorData() As Boolean
            <XmlElement()> Public Property PressureSource() As String
            <XmlElement()> Public Property PressureSubscriber() As Boolean
            <XmlElement()> Public Property NetworkOxygenMbar() As Integer
            <XmlElement()> Public Property NetworkPressureMbar() As Integer
            <XmlElement()> Public Property PressureStatusFlags() As Integer
            <XmlElement()> Public Property CalibrationIntervalSeconds() As Integer
            <XmlElement()> Public Property CellReplacementIntervalDays() As Integer
            <XmlElement()> Public Property SerialNumber() As String
            <XmlElement()> Public Property PartNumber() As String
            ''' <summary>
            ''' These map plain attributes named xsi and xsd on the root element to strings.
            ''' </summary>
            <XmlAttribute(AttributeName:="xsi")> Public Property Xsi() As String
            <XmlAttribute(AttributeName:="xsd")> Public Property Xsd() As String
            ''' <summary>
            ''' Collects any loose text directly inside the root element.
            ''' </summary>
            <XmlText()> Public Property Text() As String
        End Class
        <XmlRoot()> Public Class NetworkSensorList
            <XmlElement()> Public Property NetworkSensorData() As NetworkSensorData
        End Class
        ''' <summary>
        ''' Root of the TCP reply. Only SerialNumber is used, to derive the numeric address of the
        ''' sender.
        ''' </summary>
        <XmlRoot()> Public Class SDADatagram
            <XmlElement()> Public Property SerialNumber() As String
            <XmlElement()> Public Property DefaultText() As String
            <XmlElement()> Public Property NetworkSensorList() As NetworkSensorList
            <XmlAttribute(AttributeName:="xsi")> Public Property Xsi() As String
            <XmlAttribute(AttributeName:="xsd")> Public Property Xsd() As String
            <XmlText()> Public Property Text() As String
        End Class
	End Class
End Class
