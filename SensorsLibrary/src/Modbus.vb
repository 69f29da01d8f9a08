' Represents one Modbus device reached through a SensorHub master: it holds a list of register
' parameters and a parallel list of readings, saves and restores both as XML, and polls the
' device. ReadDataAsync drives the work: when the device is not Active it first runs
' InitializeDeviceAsync, which writes initial values to Init-flagged parameters, and then reads
' every Read-flagged parameter into the reading at the same index. A pass with no errors stamps
' the time, raises NewReading and can append a CSV row of raw and formatted values. Failed passes
' while Active are counted until the status turns Lost. Parameters and Readings must stay the same
' length and in step, and ParametersLock guards them during initialization, reads and profile
' loading.
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.IO

Public Class Modbus
    Implements IModbus

#Region "Events"

    ''' <summary>
    ''' Raised after a read pass in which every Read-flagged parameter succeeded, after
    ''' ReadingTimeStamp has been updated.
    ''' </summary>
    Public Event NewReading As EventHandler Implements IModbus.NewReading
    ''' <summary>
    ''' Raised when Status changes, either to Active after a successful initialization or to Lost
    ''' after repeated read failures.
    ''' </summary>
    Public Event NewStatus As EventHandler Implements IModbus.NewStatus

#End Region

#Region "Properties"

    Property ID As String Implements IModbus.ID
    Property DeviceName As String Implements IModbus.DeviceName
    Property Master As SensorHub Implements IModbus.Master

    ''' <summary>
    ''' True for the duration of a ReadDataAsync call. Every exit path of that method sets it back
    ''' to False.
    ''' </summary>
    ReadOnly Property IsReading As Boolean Implements IModbus.IsReading
    ReadOnly Property Address As Integer Implements IModbus.Address
    ReadOnly Property Serial As String Implements IModbus.Serial
    ReadOnly Property Type As SensorTypes = SensorTypes.Modbus Implements IModbus.Type
    ''' <summary>
    ''' Starts as Inactive. ReadDataAsync is the only place that moves it to Active or Lost.
    ''' </summary>
    ReadOnly Property Status As DeviceStatus = DeviceStatus.Inactive Implements IModbus.Status
    ''' <summary>
    ''' Set only when a full read pass succeeds, so it gives the time of the last complete set of
    ''' readings.
    ''' </summary>
    ReadOnly Property ReadingTimeStamp As Date Implements IModbus.ReadingTimeStamp

    ''' <summary>
    ''' Lock object for Parameters and Readings. Initialization, both read branches and
    ''' LoadParametersFromXmlFile take it before indexing the two lists together.
    ''' </summary>
    Public ParametersLock As New Object
    ''' <summary>
    ''' Each entry at index i is paired with Readings(i). Anything that adds or removes a parameter
    ''' must do the same to Readings, or the reads will index past the end or fill the wrong
    ''' reading.
    ''' </summary>
    Property Parameters As New ObjectModel.ObservableCollection(Of Parameter) Implements IModbus.Parameters
    ''' <summary>
    ''' Grows and is cleared in step with Parameters. Each entry is created holding only the
    ''' parameter's address, and the master fills in the rest on each read.
    ''' </summary>
    ReadOnly Property Readings As New ObjectModel.ObservableCollection(Of Reading) Implements IModbus.Readings

#End Region

#Region "Structures"

    ''' <summary>
    ''' Word and byte order used to assemble multi-register values. The Description texts are
    ''' display labels.
    ''' </summary>
    Enum Endianness As Integer
        <Description("Big Endian")> BigEndian
        <Description("Little Endian")> LittleEndian
        <Description("Big Endian (Byte-Swapped)")> BigEndianByteSwapped
        <Description("Little Endian (Byte-Swapped)")> LittleEndianByteSwapped
    End Enum

    ''' <summary>
    ''' Data type that a parameter's registers are decoded as. It is stored in XML as an enum and
    ''' read back with LoadElement_Enum.
    ''' </summary>
    Enum Representation As Integer
        <Description("16-Bit Floating Point")> Half16BitFloat
        <Description("16-Bit Signed Integer")> Signed16BitInteger
        <Description("16-Bit Unsigned Integer")> Unsigned16BitInteger
        <Description("32-Bit Floating Point")> Single32BitFloat
        <Description("32-Bit Signed Integer")> Signed32BitInteger
        <Description("32-Bit Unsigned Integer")> Unsigned32BitInteger
        <Description("64-Bit Floating Point")> Double64BitFloat
        <Description("64-Bit Signed Integer")> Signed64BitInteger
        <Description("64-Bit Unsigned Integer")> Unsigned64BitInteger
        <Description("Boolean")> [Boolean]
        <Description("String")> StringASCII
    End Enum
    ''' <summary>
    ''' Bit flags: Init=1, Read=2, Write=4. The combined members are ORs, so InitReadWrite is 7, and
    ''' the code tests one flag with (Attrib And flag) = flag.
    ''' </summary>
    Enum Attribute As Integer
        <Description("Init")> Init = 1 << 0
        <Description("Read")> Read = 1 << 1
        <Description("Write")> Write = 1 << 2
        ''' <summary>
        ''' Init Or Read = 1 Or 2 = 3. This value passes both the initialization test and the read
        ''' test.
        ''' </summary>
        <Description("Init/Read")> InitRead = Init Or Read
        <Description("Init/Write")> InitWrite = Init Or Write
        <Description("Read/Write")> ReadWrite = Read Or Write
        <Description("Init/Read/Write")> InitReadWrite = Init Or Read Or Write
    End Enum

    ''' <summary>
    ''' Describes one register block on the device together with how to decode, scale and display
    ''' it. It is persisted field by field in XML under the same element names.
    ''' </summary>
    Public Structure Parameter
        Property Name As String
        Property Type As String
        ''' <summary>
        ''' Kept as text. It is copied unchanged into the paired Reading and into the XML.
        ''' </summary>
        Property Address As String
        ''' <summary>
        ''' Loaded with a default of 1 when the element is missing.
        ''' </summary>
        Property Count As Byte
        Property Endian As Endianness
        Property Repres As Representation
        Property Attrib As Attribute
        ''' <summary>
        ''' Written to the device during InitializeDeviceAsync, but only for parameters whose Attrib
        ''' includes Init.
        ''' </summary>
        <Description("Initial Value")> Property InitVal As ULong
        <Description("Mean Filter")> Property MeanFilter As Boolean
        <Description("Unit (Prepend)")> Property UnitPrepend As String
        <Description("Unit (Append)")> Property UnitAppend As String
        ''' <summary>
        ''' Loaded with defaults Scale 1 and Offset 0, so a parameter without these elements is
        ''' shown unscaled.
        ''' </summary>
        Property Scale As Double
        Property Offset As Double
        ''' <summary>
        ''' Defaults to 4 when missing from the XML.
        ''' </summary>
        <Description("Precision")> Property Precis As Integer
    End Structure

    ''' <summary>
    ''' Result slot for one parameter. Address is the only field set in this class, and the other
    ''' fields are Friend so the master can fill them in.
    ''' </summary>
    Public Structure Reading
        Public _address As String
        Friend _rawdata As String
        Friend _state As State
        Friend _value As String
        ReadOnly Property Address As String
            Get
                Return _address
            End Get
        End Property
        ReadOnly Property RawData As String
            Get
                Return _rawdata
            End Get
        End Property
        ReadOnly Property State As State
            Get
                Return _state
            End Get
        End Property
        ReadOnly Property Value As String
            Get
                Return _value
            End Get
        End Property
    End Structure

    Enum State As Integer
        ''' <summary>
        ''' Internal marker for a good read. The values 1 to 4 match the standard Modbus exception
        ''' codes for illegal function, illegal data address, illegal data value and server device
        ''' failure.
        ''' </summary>
        Valid = -1 'Internally Used Only
        Unknown = 0
        IllegalFunc = 1
        IllegalAddr = 2
        IllegalVal = 3
        DeviceFail = 4
    End Enum

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds a device from a saved node. Check XmlLoadingFailed afterwards, because a missing ID,
    ''' name or address does not throw.
    ''' </summary>
    Friend Sub New(node As Xml.XmlNode)
        LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' Builds a new device at the given bus address. Parameters and Readings start empty.
    ''' </summary>
    Friend Sub New(address As Integer, Optional devicename As String = "")
        _Address = address
        _Type = SensorTypes.Modbus
        ' A new device gets the ID it is saved and found under.
        ID = Guid.NewGuid.ToString
        ' A blank or whitespace-only name falls back to the address, so address 7 becomes "Device
        ' 7".
        If String.IsNullOrWhiteSpace(devicename) Then
            _DeviceName = "Device " & address.ToString
        Else
            _DeviceName = devicename
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Day whose CSV revision counter is in use. When the day changes, attemptrev goes back to 0.
    ''' </summary>
    Dim attemptdate As Date = Now.ToString("yyyy-MM-dd") 'Keeps track of attempts at saving the raw reading output
    ''' <summary>
    ''' Suffix for the raw-data CSV name. It is raised whenever an existing file's header no longer
    ''' matches the current parameters, and it persists across calls, so later rows go straight to
    ''' the revised file.
    ''' </summary>
    Dim attemptrev As Integer = 0
    ''' <summary>
    ''' Counts consecutive failed read passes while Active. It is reset by any successful pass.
    ''' </summary>
    Dim readerrors As Integer = 0

    ''' <summary>
    ''' Runs on a thread-pool task. It returns False if the master does not detect the address or
    ''' detection throws, and otherwise returns True.
    ''' </summary>
    Friend Function InitializeDeviceAsync() As Task(Of Boolean)
        Return Task.Run(Function()
                            'Test Device
                            Try
                                ' Detection must pass before any initial values are written.
                                If Not Master.Modbus_Detect(Address) Then Return False

                                'Execute initialization routines
                                SyncLock ParametersLock
                                    For i = 0 To Parameters.Count - 1 'Init doesn't take place unless its open, so no need to test here
                                        ' For example, Attrib InitRead (3) And Init (1) gives 1,
                                        ' so the parameter gets its InitVal. Attrib Read (2) And
                                        ' Init gives 0, so it is skipped.
                                        If (Parameters(i).Attrib And Attribute.Init) = Attribute.Init Then
                                            ' Each write is attempted on its own. A failing
                                            ' parameter is skipped and does not stop the others or
                                            ' make initialization fail.
                                            Try
                                                Master.Modbus_WriteValues(Address, Parameters(i), Readings(i), Parameters(i).InitVal)
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    Next
                                End SyncLock

                                Return True
                            Catch ex As Exception
                                Return False
                            End Try
                        End Function)
    End Function

    Public ReadOnly Property XmlLoadingFailed As Boolean

    ''' <summary>
    ''' Writes the elements that LoadFromXmlNode reads back, plus Type, which the loader does not
    ''' read because the class fixes it to Modbus.
    ''' </summary>
    Public Overloads Function CreateXmlNode(xmlDoc As Xml.XmlDocument, nodename As String) As Xml.XmlElement Implements IModbus.CreateXmlNode
        Dim SensorNode = xmlDoc.CreateElement(nodename)

        AppendChild(xmlDoc, SensorNode, ID, "ID")
        AppendChild(xmlDoc, SensorNode, DeviceName, "DeviceName")
        AppendChild(xmlDoc, SensorNode, Address, "Address")
        AppendChild(xmlDoc, SensorNode, Type, "Type")

        Dim ParamsNode = xmlDoc.CreateElement("Parameters")
        ' Parameter elements keep list order. On reload that order decides which Reading each
        ' parameter is paired with.
        For Each P In Parameters.ToList
            Dim ParamNode = xmlDoc.CreateElement("Parameter")
            AppendChild(xmlDoc, ParamNode, P.Name, "Name")
            AppendChild(xmlDoc, ParamNode, P.Type, "Type")
            AppendChild(xmlDoc, ParamNode, P.Address, "Address")
            AppendChild(xmlDoc, ParamNode, P.Count, "Count")
            AppendChild(xmlDoc, ParamNode, P.Endian, "Endian")
            AppendChild(xmlDoc, ParamNode, P.Repres, "Repres")
            AppendChild(xmlDoc, ParamNode, P.Attrib, "Attrib")
            AppendChild(xmlDoc, ParamNode, P.InitVal, "InitVal")
            AppendChild(xmlDoc, ParamNode, P.MeanFilter, "MeanFilter")
            AppendChild(xmlDoc, ParamNode, P.UnitPrepend, "UnitPrepend")
            AppendChild(xmlDoc, ParamNode, P.UnitAppend, "UnitAppend")
            AppendChild(xmlDoc, ParamNode, P.Scale, "Scale")
            AppendChild(xmlDoc, ParamNode, P.Offset, "Offset")
            AppendChild(xmlDoc, ParamNode, P.Precis, "Precis")


            ParamsNode.AppendChild(ParamNode)
        Next
        SensorNode.AppendChild(ParamsNode)

        Return SensorNode

    End Function

    ''' <summary>
    ''' Appends the saved parameters to the existing lists. It does not clear them first, so calling
    ''' it twice on the same instance doubles Parameters and Readings.
    ''' </summary>
    Sub LoadFromXmlNode(node As Xml.XmlNode) Implements IModbus.LoadFromXmlNode
        ' Reset first so a failure flag from an earlier load does not carry over.
        _XmlLoadingFailed = False

        If node Is Nothing Then
            _XmlLoadingFailed = True
            Return
        End If

        ID = LoadElement_String(node, "ID", String.Empty)
        DeviceName = LoadElement_String(node, {"DeviceName", String.Empty}, Nothing)
        ' -1 marks a missing address and is one of the conditions that set XmlLoadingFailed below.
        _Address = LoadElement_Integer(node, "Address", -1)

        Dim ParamsNode As Xml.XmlNode = node.SelectSingleNode("Parameters")
        If ParamsNode IsNot Nothing Then
            Dim ParamNodes As Xml.XmlNodeList = ParamsNode.SelectNodes("Parameter")
            If ParamNodes IsNot Nothing Then
                For i = 0 To ParamNodes.Count - 1
                    ' Read once so the parameter and its Reading get the same address text.
                    Dim addr As String = LoadElement_String(ParamNodes(i), "Address", "0")

                    Parameters.Add(New Parameter With {.Name = LoadElement_String(ParamNodes(i), "Name", String.Empty),
                                                       .Type = LoadElement_String(ParamNodes(i), "Type", String.Empty),
                                                       .Address = addr,
                                                       .Count = LoadElement_Byte(ParamNodes(i), "Count", 1),
                                                       .Endian = LoadElement_Enum(Of Endianness)(ParamNodes(i), "Endian"),
                                                       .Repres = LoadElement_Enum(Of Representation)(ParamNodes(i), "Repres"),
                                                       .Attrib = LoadElement_Enum(Of Attribute)(ParamNodes(i), "Attrib"),
                                                       .InitVal = LoadElement_ULong(ParamNodes(i), "InitVal", 0),
                                                       .MeanFilter = LoadElement_Boolean(ParamNodes(i), "MeanFilter", False),
                                                       .UnitPrepend = LoadElement_String(ParamNodes(i), "UnitPrepend", String.Empty),
                                                       .UnitAppend = LoadElement_String(ParamNodes(i), "UnitAppend", String.Empty),
                                                       .Scale = LoadElement_Double(ParamNodes(i), "Scale", 1),
                                                       .Offset = LoadElement_Double(ParamNodes(i), "Offset", 0),
                                                       .Precis = LoadElement_Integer(ParamNodes(i), "Precis", 4)})
                    ' Added right after its parameter, which keeps index i pointing at the
                    ' matching pair.
                    Readings.Add(New Reading With {._address = addr})
                Next
            End If
        End If

        ' Or evaluates all three conditions. Parameters are still loaded even when the flag ends
        ' up True, so the caller decides whether to keep the device.
        If String.IsNullOrWhiteSpace(ID) Or
            String.IsNullOrWhiteSpace(DeviceName) Or
            Address = -1 Then _XmlLoadingFailed = True

    End Sub

    ''' <summary>
    ''' Loads a profile file whose root is ModbusProfile with a Parameters child. If replace is True
    ''' it clears existing parameters and readings first, otherwise it appends. It returns False if
    ''' the file is missing or the expected nodes are absent.
    ''' </summary>
    Public Function LoadParametersFromXmlFile(path As String, replace As Boolean) As Boolean
        If Not File.Exists(path) Then Return False

        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched
        ' while loading.
        xmlDoc.XmlResolver = Nothing
        ' A load error is swallowed here. The document then has no DocumentElement, the ?. chain
        ' below gives Nothing, and the method returns False.
        Try
            Using read As New FileStream(path, FileMode.Open, FileAccess.Read)
                xmlDoc.Load(read)
                read.Close()
            End Using
        Catch ex As Exception
        End Try

        ' The absolute XPath requires ModbusProfile to be the document root.
        Dim ParamsNode As Xml.XmlNode = xmlDoc?.DocumentElement?.SelectSingleNode("/ModbusProfile/Parameters")
        If ParamsNode Is Nothing Then Return False

        Dim ParamNodes As Xml.XmlNodeList = ParamsNode.SelectNodes("Parameter")
        If ParamNodes Is Nothing Then Return False

        SyncLock ParametersLock
            ' Both lists are cleared together so their indexes stay paired.
            If replace Then
                Parameters.Clear()
                Readings.Clear()
            End If

            For i = 0 To ParamNodes.Count - 1
                Dim addr As String = LoadElement_String(ParamNodes(i), "Address", "0")

                Parameters.Add(New Parameter With {.Name = LoadElement_String(ParamNodes(i), "Name", String.Empty),
                                                       .Type = LoadElement_String(ParamNodes(i), "Type", String.Empty),
                                                       .Address = LoadElement_String(ParamNodes(i), "Address", "0"),
                                                       .Count = LoadElement_Byte(ParamNodes(i), "Count", 1),
                                                       .Endian = LoadElement_Enum(Of Endianness)(ParamNodes(i), "Endian"),
                                                       .Repres = LoadElement_Enum(Of Representation)(ParamNodes(i), "Repres"),
                                                       .Attrib = LoadElement_Enum(Of Attribute)(ParamNodes(i), "Attrib"),
                                                       .InitVal = LoadElement_ULong(ParamNodes(i), "InitVal", 0),
                                                       .MeanFilter = LoadElement_Boolean(ParamNodes(i), "MeanFilter", False),
                                                       .UnitPrepend = LoadElement_String(ParamNodes(i), "UnitPrepend", String.Empty),
                                                       .UnitAppend = LoadElement_String(ParamNodes(i), "UnitAppend", String.Empty),
                                                       .Scale = LoadElement_Double(ParamNodes(i), "Scale", 1),
                                                       .Offset = LoadElement_Double(ParamNodes(i), "Offset", 0),
                                                       .Precis = LoadElement_Integer(ParamNodes(i), "Precis", 4)})
                ' Appended alongside its parameter, so a profile with 3 parameters adds exactly 3
                ' readings.
                Readings.Add(New Reading With {._address = addr})
            Next
        End SyncLock

        Return True

    End Function

    ''' <summary>
    ''' Performs one poll cycle. It initializes the device if needed, reads Read-flagged parameters,
    ''' publishes and optionally logs the results, and otherwise counts failures toward a Lost
    ''' status.
    ''' </summary>
    Public Async Function ReadDataAsync() As Task Implements IModbus.ReadDataAsync
        _IsReading = True

        ' If Master is Nothing, the ?. yields Nothing, which tests as False. The call then goes to
        ' the failure counting at the end, like a closed master.
        If Master?.IsOpen Then

            ' Initialization is repeated on every call until it succeeds, including after the
            ' device has been marked Lost.
            If Not Status = DeviceStatus.Active Then
                If Await InitializeDeviceAsync() Then
                    _Status = DeviceStatus.Active
                    RaiseEvent NewStatus(Me, Nothing)
                Else
                    If Status = DeviceStatus.Active Then
                        _Status = DeviceStatus.Lost
                        RaiseEvent NewStatus(Me, Nothing)
                    End If
                    ' Returning here skips the failure counter, so a device that never initialized
                    ' stays in its current status.
                    _IsReading = False
                    Exit Function
                End If
            End If

            Dim haserror As Boolean = False

            ' When a UI dispatcher is set, the reads run on its thread. Invoke waits for the
            ' delegate to finish, so haserror is final before it is checked.
            If uidispatcher IsNot Nothing Then
                uidispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Send, New Action(Sub()
                                        SyncLock ParametersLock
                                            For i = 0 To Parameters.Count - 1
                                                ' Only parameters with the Read flag are polled.
                                                ' Write-only or Init-only entries keep their
                                                ' previous Reading.
                                                If (Parameters(i).Attrib And Attribute.Read) = Attribute.Read Then
                                                    Try
                                                        Master.Modbus_ReadValues(Address, Parameters(i), Readings(i))

                                                    Catch ex As Exception
                                                        haserror = True
                                                    End Try
                                                End If
                                            Next
                                        End SyncLock
                                    End Sub))
            Else
                SyncLock ParametersLock
                    For i = 0 To Parameters.Count - 1
                        If (Parameters(i).Attrib And Attribute.Read) = Attribute.Read Then
                            Try
                                Master.Modbus_ReadValues(Address, Parameters(i), Readings(i))
                            Catch ex As Exception
                                haserror = True
                            End Try
                        End If
                    Next
                End SyncLock
            End If

            ' A single failed parameter makes the whole pass count as failed. No event is raised
            ' and no row is logged.
            If Not haserror Then
                readerrors = 0
                ' The counter is reset first so only consecutive failures lead to Lost.
                _ReadingTimeStamp = Now
                RaiseEvent NewReading(Me, Nothing)

                '****************************************************
                'Save raw data output (if option is set)
                If Parameters.Count > 0 AndAlso SM_RawData <> String.Empty Then
                    ' The rest of this block builds one CSV row plus the header it must sit under,
                    ' then appends the row to the day's file for this address.
                    Dim Output As String = Nothing
                    Dim Row As String = ""

                    ' The header lists every parameter, not only readable ones. It is compared
                    ' with the file's first line to decide whether a new file revision is needed.
                    Dim Header As String = "Date,Timestamp,"
                    Dim columnheaders As New List(Of String)
                    For Each p In Parameters
                        Dim Wrap As String = " "
                        ' Joins the trimmed prepend and append units with one space and drops
                        ' empty parts. For example, "" and "°C" give "°C", and "$" and "/h" give
                        ' "$ /h".
                        Dim units As String = String.Join(Wrap, {p.UnitPrepend?.TrimEnd(), p.UnitAppend?.TrimStart()}.Where(Function(s) Not String.IsNullOrEmpty(s)))
                        ' For example, Name "Temp" with units "°C" gives "Temp (°C) [Raw bytes]".
                        ' A blank name becomes "Unnamed", and no units gives "Temp [Raw bytes]".
                        columnheaders.Add((If(String.IsNullOrWhiteSpace(p.Name), "Unnamed", p.Name)) & (If(String.IsNullOrWhiteSpace(units), " ", " (" & units & ") ")) & "[Raw bytes]")
                        columnheaders.Add((If(String.IsNullOrWhiteSpace(p.Name), "Unnamed", p.Name)) & (If(String.IsNullOrWhiteSpace(units), " ", " (" & units & ") ")) & "[Formatted]")
                    Next
                    Header &= Join(columnheaders.ToArray, ",")

                    ' Two cells per reading, raw then formatted, in the same order as the two
                    ' header columns per parameter.
                    Dim values As New List(Of String)
                    For Each r In Readings
                        values.Add(r.RawData)
                        ' Commas in the formatted value become dots so they do not split the
                        ' column. For example, "12,5" is written as "12.5".
                        values.Add(r.Value?.Replace(",", "."))
                    Next
                    Row &= Join(values.ToArray, ",")

                    Dim now_string As String = Now.ToString("yyyy-MM-dd")
                    ' On the first write of a new day the revision resets, so the first file of
                    ' each day has no suffix.
                    If attemptdate <> now_string Then
                        attemptdate = now_string
                        attemptrev = 0
                    End If

                    ' The row starts with the date in yyyy-MM-dd form and the time in HH:mm:ss,
                    ' matching the Date and Timestamp header columns.
                    Output = now_string & "," & Now.ToString("HH:mm:ss") & "," & Row & Environment.NewLine

                    ' Loops until a file with a matching header, or a new file, is found. Any
                    ' exception stops the loop and the row is dropped without notice.
                    While True
                        Try
                            Directory.CreateDirectory(SM_RawData)

                            ' SM_RawData is joined without a separator, so it needs a trailing
                            ' separator for the file to land inside that folder. For address 5 at
                            ' revision 1 the name ends in "_Sensor_Modbus_5_1.csv".
                            Dim Filename As String = SM_RawData & now_string & "_Sensor_Modbus_" & Address.ToString & (If(attemptrev > 0, "_" & attemptrev.ToString, "")) & ".csv"
                            ' A file that is missing or empty is treated as new and gets the
                            ' header written first.
                            If File.Exists(Filename) AndAlso FileLen(Filename) > 0 Then
                                ' A different first line means the parameter set has changed since
                                ' the file was started, so the next revision number is tried.
                                If File.ReadLines(Filename, System.Text.Encoding.UTF8).ElementAtOrDefault(0) <> Header Then
                                    attemptrev += 1
                                    Continue While 'another file revision is needed
                                End If 'otherwise write 'output'
                            Else
                                File.AppendAllText(Filename, Header & Environment.NewLine, System.Text.Encoding.UTF8)
                            End If

                            ' Reached both after writing a fresh header and when the existing
                            ' header matches.
                            File.AppendAllText(Filename, Output, System.Text.Encoding.UTF8)

                            Exit While
                        Catch ex As Exception
                            ' Write errors such as a locked file or an inaccessible folder are
                            ' ignored. The reading has still been published.
                            Exit While
                        End Try
                    End While
                End If
                '****************************************************

                _IsReading = False
                Exit Function
            End If
        End If

        ' Failures only count while Active. For example, starting from 0 the fourth consecutive
        ' failure reaches 4, which is greater than 3, so the status turns Lost and the counter
        ' resets.
        If Status = DeviceStatus.Active Then
            readerrors += 1
            If readerrors > 3 Then
                readerrors = 0
                _Status = DeviceStatus.Lost
                RaiseEvent NewStatus(Me, Nothing)
            End If
        End If

        _IsReading = False

    End Function

#End Region

End Class
