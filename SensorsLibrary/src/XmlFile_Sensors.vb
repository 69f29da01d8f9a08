Imports System.IO
Imports System.Windows.Threading
Imports System.Xml

''' <summary>
''' The saved sensor list: one XML file with the network hubs ("address:port") and every
''' sensor's node, matched by its ID. Each change is written straight to the file. Saved
''' sensors on the reserved simulation addresses come back as simulations when a dispatcher is
''' given.
''' </summary>
Friend Class XmlFile_Sensors

    ''' <summary>
    ''' Element names for the file's layout: a root element holds one section of hub elements, each
    ''' carrying its name as text, and one section of sensor elements.
    ''' </summary>
    Const MainNode As String = "Sensors"
    Const HubsNode As String = "SensorHubs"
    Const HubNode As String = "SensorHub"
    Const SensorsNode As String = "SensorList"
    Const SensorNode As String = "Sensor"

    ''' <summary>
    ''' When this is Nothing, sensors saved on the simulation addresses load as ordinary sensors.
    ''' </summary>
    Private ReadOnly dispatcher As Dispatcher
    Private ReadOnly filepath As String
    ''' <summary>
    ''' Guards both doc and the file on disk; FindSensor and Save take no lock, so they may only run
    ''' inside a member that already holds it.
    ''' </summary>
    Private ReadOnly filelock As New Object
    ''' <summary>
    ''' Stays Nothing until LoadXmlDocument runs, so that call must come before any other member.
    ''' </summary>
    Private doc As XmlDocument

    Friend Sub New(d As Dispatcher, path As String)
        dispatcher = d
        filepath = path
    End Sub

    ''' <summary>
    ''' Reads the file; a missing or unreadable file gives an empty list.
    ''' </summary>
    Friend Sub LoadXmlDocument()
        SyncLock filelock
            ' With no resolver, loading fetches no external DTDs or entities.
            doc = New XmlDocument With {.XmlResolver = Nothing}
            Try
                If File.Exists(filepath) Then doc.Load(filepath)
            Catch ex As Exception
                ' A fresh document replaces anything partly loaded before the failure.
                doc = New XmlDocument With {.XmlResolver = Nothing}
            End Try
            ' Adding a missing root and both sections lets every later member index
            ' DocumentElement(name) without a null check; a root with another name is kept and the
            ' sections go under it.
            If doc.DocumentElement Is Nothing Then doc.AppendChild(doc.CreateElement(MainNode))
            For Each name In {HubsNode, SensorsNode}
                If doc.DocumentElement(name) Is Nothing Then doc.DocumentElement.AppendChild(doc.CreateElement(name))
            Next
        End SyncLock
    End Sub

    Private Sub Save()
        ' Creates the target folder first; this does nothing if the folder already exists.
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(filepath)))
        doc.Save(filepath)
    End Sub

    ''' <summary>
    ''' Linear search by ID string; the first match wins.
    ''' </summary>
    Private Function FindSensor(s As ISensor) As XmlNode
        For Each node As XmlNode In doc.DocumentElement(SensorsNode).ChildNodes
            If LoadElement_String(node, "ID", Nothing) = s.ID Then Return node
        Next
        Return Nothing
    End Function

    Friend Function GetAllSensorHubs() As List(Of String)
        SyncLock filelock
            ' Returns a new list of each hub's text, in file order.
            Return doc.DocumentElement(HubsNode).ChildNodes.Cast(Of XmlNode).Select(Function(n) n.InnerText).ToList
        End SyncLock
    End Function

    ''' <summary>
    ''' Nodes of an unknown type, and Modbus nodes that fail to load, are left out.
    ''' </summary>
    Friend Function GetAllSensors() As List(Of ISensor)
        Dim list As New List(Of ISensor)
        SyncLock filelock
            For Each node As XmlNode In doc.DocumentElement(SensorsNode).ChildNodes
                ' A missing address reads as 0 and only decides whether a simulation is built.
                Dim address = LoadElement_Integer(node, "Address", 0)
                ' Types with no case below are skipped and never reach the returned list.
                Select Case LoadElement_Enum(Of SensorTypes)(node, "Type")
                    Case SensorTypes.Keller
                        If dispatcher IsNot Nothing AndAlso depthmetersimulationaddresses.Contains(address) Then
                            ' Simulations are built from the dispatcher and then filled from the
                            ' node, while real sensors take the node in their constructor.
                            Dim dm As New DepthmeterSimulation(dispatcher, address)
                            dm.LoadFromXmlNode(node)
                            list.Add(dm)
                        Else
                            list.Add(New Depthmeter(node))
                        End If
                    Case SensorTypes.Lorrotro, SensorTypes.SatSystems
                        If dispatcher IsNot Nothing AndAlso gasanalyzersimulationaddresses.Contains(address) Then
                            Dim ga As New GasAnalyzerSimulation(dispatcher, address)
                            ga.LoadFromXmlNode(node)
                            list.Add(ga)
                        Else
                            list.Add(New GasAnalyzer(node))
                        End If
                    Case SensorTypes.Modbus
                        Dim mb As New Modbus(node)
                        If Not mb.XmlLoadingFailed Then list.Add(mb)
                    Case SensorTypes.NmeaPos
                        list.Add(New PositioningDevice(node))
                    Case SensorTypes.Cygnus
                        list.Add(New ThicknessGauge(node))
                End Select
            Next
        End SyncLock
        Return list
    End Function

    ''' <summary>
    ''' A sensor already saved under the same ID is replaced only when updateifexists is True.
    ''' </summary>
    Friend Sub AddSensor(s As ISensor, updateifexists As Boolean)
        SyncLock filelock
            Dim existing = FindSensor(s)
            ' An existing sensor with updateifexists False leaves the file untouched and unsaved.
            If existing IsNot Nothing AndAlso Not updateifexists Then Exit Sub
            Dim node = s.CreateXmlNode(doc, SensorNode)
            If existing IsNot Nothing Then
                ' Replacing in place keeps the sensor's position in the list.
                doc.DocumentElement(SensorsNode).ReplaceChild(node, existing)
            Else
                doc.DocumentElement(SensorsNode).AppendChild(node)
            End If
            ' Every change rewrites the whole file at once.
            Save()
        End SyncLock
    End Sub

    Friend Sub UpdateSensor(s As ISensor)
        SyncLock filelock
            Dim existing = FindSensor(s)
            ' UpdateSensor never adds a sensor, so one that was never saved is ignored.
            If existing Is Nothing Then Exit Sub
            doc.DocumentElement(SensorsNode).ReplaceChild(s.CreateXmlNode(doc, SensorNode), existing)
            Save()
        End SyncLock
    End Sub

    Friend Sub DeleteSensor(s As ISensor)
        SyncLock filelock
            Dim existing = FindSensor(s)
            If existing Is Nothing Then Exit Sub
            doc.DocumentElement(SensorsNode).RemoveChild(existing)
            Save()
        End SyncLock
    End Sub

    ''' <summary>
    ''' A hub already in the list is not added twice.
    ''' </summary>
    Friend Sub AddSensorHub(name As String)
        SyncLock filelock
            ' GetAllSensorHubs takes filelock again on the same thread, and SyncLock allows that.
            ' The match is exact and case-sensitive.
            If GetAllSensorHubs.Contains(name) Then Exit Sub
            Dim node = doc.CreateElement(HubNode)
            node.InnerText = name
            doc.DocumentElement(HubsNode).AppendChild(node)
            Save()
        End SyncLock
    End Sub

    Friend Sub DeleteSensorHub(name As String)
        SyncLock filelock
            ' Only the first hub with this name is removed. The method returns right after
            ' removing it, so it does not go on enumerating the child list it has just changed.
            For Each node As XmlNode In doc.DocumentElement(HubsNode).ChildNodes
                If node.InnerText = name Then
                    doc.DocumentElement(HubsNode).RemoveChild(node)
                    Save()
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub
End Class
