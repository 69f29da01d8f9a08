Imports System.Xml

''' <summary>
''' What every sensor class shares: identity, hub, status, the two events and the saved
''' fields. A new sensor gets a new ID, the key it is saved under. Status goes Inactive ->
''' Active on the first good reading, and Active -> Lost after four failed reads in a row.
''' </summary>
Public MustInherit Class SensorDevice
    Implements ISensor

    Public Event NewReading As EventHandler Implements ISensor.NewReading
    Public Event NewStatus As EventHandler Implements ISensor.NewStatus

    Property ID As String = Guid.NewGuid.ToString Implements ISensor.ID
    Property DeviceName As String Implements ISensor.DeviceName
    Property Master As SensorHub Implements ISensor.Master
    ReadOnly Property Address As Integer Implements ISensor.Address
    ReadOnly Property Serial As String Implements ISensor.Serial
    ReadOnly Property Type As SensorTypes Implements ISensor.Type
    ReadOnly Property Status As DeviceStatus = DeviceStatus.Inactive Implements ISensor.Status
    ReadOnly Property ReadingTimeStamp As Date Implements ISensor.ReadingTimeStamp
    ReadOnly Property IsReading As Boolean

    Private readerrors As Integer = 0

    Protected Sub New(type As SensorTypes, address As Integer, serial As String, devicename As String)
        _Type = type
        _Address = address
        _Serial = serial
        _DeviceName = If(String.IsNullOrWhiteSpace(devicename), "Device " & If(serial, address.ToString), devicename)
    End Sub

    ''' <summary>
    ''' Reads once from the hub on a worker thread (ReadFromHub), then reports: a good read
    ''' stamps the time and raises NewReading; a failed one counts towards Lost. As for Modbus,
    ''' only an open hub is read: a hub removed or dropped stays closed. A Lorrotro unit needs no
    ''' hub: its broadcasts are read.
    ''' </summary>
    Public Overridable Async Function ReadDataAsync() As Task Implements ISensor.ReadDataAsync
        _IsReading = True
        Dim ok As Boolean = False
        If (Master IsNot Nothing AndAlso Master.IsOpen) OrElse Type = SensorTypes.Lorrotro Then
            ok = Await Task.Run(Function()
                                    Try
                                        Return ReadFromHub()
                                    Catch ex As Exception
                                        Return False
                                    End Try
                                End Function)
        End If
        If ok Then
            ReadingDone()
        ElseIf Status = DeviceStatus.Active Then
            readerrors += 1
            If readerrors > 3 Then
                readerrors = 0
                SetStatus(DeviceStatus.Lost)
            End If
        End If
        _IsReading = False
    End Function

    ''' <summary>
    ''' One read from Master into the sensor's fields; False or an exception means no answer.
    ''' </summary>
    Protected MustOverride Function ReadFromHub() As Boolean

    Protected Sub ReadingDone()
        readerrors = 0
        _ReadingTimeStamp = Now
        If Status <> DeviceStatus.Active Then SetStatus(DeviceStatus.Active)
        RaiseEvent NewReading(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' For the simulations, which live on reserved addresses the real devices refuse.
    ''' </summary>
    Protected Sub SetAddress(value As Integer)
        _Address = value
    End Sub

    Protected Sub SetStatus(value As DeviceStatus)
        _Status = value
        RaiseEvent NewStatus(Me, EventArgs.Empty)
    End Sub

    Public Function CreateXmlNode(xmlDoc As XmlDocument, nodename As String) As XmlElement Implements ISensor.CreateXmlNode
        Dim node = xmlDoc.CreateElement(nodename)
        AppendChild(xmlDoc, node, ID, "ID")
        AppendChild(xmlDoc, node, DeviceName, "DeviceName")
        AppendChild(xmlDoc, node, Address, "Address")
        AppendChild(xmlDoc, node, Serial, "Serial")
        AppendChild(xmlDoc, node, Type, "Type")
        WriteSettings(xmlDoc, node)
        Return node
    End Function

    Public Sub LoadFromXmlNode(node As XmlNode) Implements ISensor.LoadFromXmlNode
        ID = LoadElement_String(node, "ID", ID)
        DeviceName = LoadElement_String(node, "DeviceName", DeviceName)
        _Address = LoadElement_Integer(node, "Address", Address)
        _Serial = LoadElement_String(node, "Serial", Serial)
        _Type = LoadElement_Enum(Of SensorTypes)(node, "Type", Type)
        ReadSettings(node)
    End Sub

    Protected Overridable Sub WriteSettings(xmlDoc As XmlDocument, node As XmlElement)
    End Sub

    Protected Overridable Sub ReadSettings(node As XmlNode)
    End Sub
End Class
