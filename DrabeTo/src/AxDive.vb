Imports System.Xml
Imports DataStorageLibrary

''' <summary>
''' One revision of a dive: its number, the diver, the project and team, the deco outline, the
''' comments and bailout values, and the live depth readings kept in the dive's data file. All
''' revisions of one dive share Rev0ID (the first revision's ID) and the data file.
''' </summary>
Public Class AxDive
    Inherits ObservableObject
    Implements ISavableXml

#Region " Values "
    ''' <summary>
    ''' Each revision has its own ID. Rev0ID, which is shared, ties the revisions of one dive
    ''' together.
    ''' </summary>
    Public Property ID As String Implements ISavable.ID
    Public Property Rev0ID As String
    ''' <summary>
    ''' Zero-based. RefText1 shows RevNum plus one, so revision 0 is listed as 1.
    ''' </summary>
    Public Property RevNum As Integer
    Public Property RevDate As Date
    Public Property Creation As Date

    Public Property SystemID As String
    Public Property SystemName As String
    Public Property DiveNumberPrefix As String
    Public Property DiveNumber As Double

    Public Property Diver As AxEmployee
    Public Property Project As DiveProject
    ''' <summary>
    ''' Never Nothing: it starts as an empty team, and LoadFromXmlNode always assigns a new
    ''' DiveTeam.
    ''' </summary>
    Public Property Team As New DiveTeam
    Public Property Outline As DecoLibrary.DiveOutline
    Public Property LiveMeasurements As LiveMeasurements

    Public Property DiveComments As New List(Of TimeStampedString)
    Public Property BailoutValues As New List(Of TimeStampedString)

    ''' <summary>
    ''' Folder of the dive data file; the readings of every revision go to one file named by Rev0ID.
    ''' </summary>
    Public Property DiveDataFolderPath As String
    ''' <summary>
    ''' Example: folder Dives and Rev0ID abc give Dives\abc.csv. A Nothing folder gives just
    ''' abc.csv, a path relative to the working folder.
    ''' </summary>
    Public ReadOnly Property DiveDataFullPath As String
        Get
            Return IO.Path.Combine(If(DiveDataFolderPath, String.Empty), Rev0ID & ".csv")
        End Get
    End Property

    Public ReadOnly Property RefName As String Implements ISavable.RefName
        Get
            Return DiveNumberPrefix & " " & StringUtilities.DoubleTS(DiveNumber, 0)
        End Get
    End Property
    Public ReadOnly Property RefText1 As String Implements ISavable.RefText1
        Get
            Return (RevNum + 1).ToString
        End Get
    End Property
    Public ReadOnly Property RefText2 As String Implements ISavable.RefText2
        Get
            Return If(Diver Is Nothing, String.Empty, Diver.Name)
        End Get
    End Property
    ''' <summary>
    ''' NewRevision carries Creation over, so every revision of a dive shows the first revision's
    ''' creation time.
    ''' </summary>
    Public ReadOnly Property RefTimeStamp As Date Implements ISavable.RefTimeStamp
        Get
            Return Creation
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' A new dive: revision 0, stamped now, with an empty outline until a planning is applied.
    ''' </summary>
    Public Sub New(diver As AxEmployee, project As DiveProject, datafolder As String)
        ID = Guid.NewGuid.ToString
        ' The first revision is its own revision 0, which makes its ID the shared key for the data
        ' file.
        Rev0ID = ID
        RevNum = 0
        Creation = Now
        RevDate = Creation
        Me.Diver = diver
        Me.Project = project
        DiveDataFolderPath = datafolder
        Outline = New DecoLibrary.DiveOutline
        ' Receives this dive, so it is created last, after the folder and the outline are set.
        LiveMeasurements = New LiveMeasurements(Me)
    End Sub

    ''' <summary>
    ''' Check XmlLoadingFailed afterwards.
    ''' </summary>
    Public Sub New(node As XmlNode)
        LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' A copy of this dive as the next revision: new ID, revision number plus one, dated now.
    ''' </summary>
    Friend Function NewRevision() As AxDive
        ' The copy is made by writing this dive to XML and loading it back. The diver, project,
        ' team, outline and comment lists therefore become new objects, not shared ones. Rev0ID,
        ' Creation and DiveDataFolderPath carry over, so the new revision keeps using the same
        ' data file. The new revision's live measurements are rebuilt from that XML.
        Dim doc As New XmlDocument
        Dim d As New AxDive(CreateXmlNode(doc, NameOf(AxDive)))
        d.ID = Guid.NewGuid.ToString
        d.RevNum = RevNum + 1
        d.RevDate = Now
        Return d
    End Function

    ''' <summary>
    ''' Nothing is ignored. The existing Project object is updated in place. Only when there is none
    ''' is one created first, with the given ProjectID, so anything bound to the current object sees
    ''' the change.
    ''' </summary>
    Friend Sub UpdateProject(p As DiveProject)
        If p Is Nothing Then Return
        If Project Is Nothing Then Project = New DiveProject(p.ProjectID)
        Project.UpdateProject(p)
        NotifyPropertyChanged(NameOf(Project))
    End Sub
#End Region

#Region " Xml "
    Private _XmlLoadingFailed As Boolean
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property

    Public Function CreateXmlNode(xmlDoc As XmlDocument, nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        Dim node As XmlElement = xmlDoc.CreateElement(nodename)
        ' Diver, Project, Outline and LiveMeasurements are written only when set. Team and both
        ' comment lists are always written, so loading finds them.
        XmlUtilities.AppendChild(xmlDoc, node, ID, NameOf(ID))
        XmlUtilities.AppendChild(xmlDoc, node, Rev0ID, NameOf(Rev0ID))
        XmlUtilities.AppendChild(xmlDoc, node, RevNum, NameOf(RevNum))
        XmlUtilities.AppendChild(xmlDoc, node, RevDate, NameOf(RevDate))
        XmlUtilities.AppendChild(xmlDoc, node, Creation, NameOf(Creation))
        XmlUtilities.AppendChild(xmlDoc, node, SystemID, NameOf(SystemID))
        XmlUtilities.AppendChild(xmlDoc, node, SystemName, NameOf(SystemName))
        XmlUtilities.AppendChild(xmlDoc, node, DiveNumberPrefix, NameOf(DiveNumberPrefix))
        XmlUtilities.AppendChild(xmlDoc, node, DiveNumber, NameOf(DiveNumber))
        XmlUtilities.AppendChild(xmlDoc, node, DiveDataFolderPath, NameOf(DiveDataFolderPath))
        If Diver IsNot Nothing Then node.AppendChild(Diver.CreateXmlNode(xmlDoc, NameOf(Diver)))
        If Project IsNot Nothing Then node.AppendChild(Project.CreateXmlNode(xmlDoc, NameOf(Project)))
        node.AppendChild(Team.CreateXmlNode(xmlDoc, NameOf(Team)))
        If Outline IsNot Nothing Then node.AppendChild(Outline.CreateXmlNode(xmlDoc, NameOf(Outline)))
        If LiveMeasurements IsNot Nothing Then node.AppendChild(LiveMeasurements.CreateXmlNode(xmlDoc, NameOf(LiveMeasurements)))
        node.AppendChild(TimeStampedString.CreateListNode(xmlDoc, NameOf(DiveComments), DiveComments))
        node.AppendChild(TimeStampedString.CreateListNode(xmlDoc, NameOf(BailoutValues), BailoutValues))
        Return node
    End Function

    ''' <summary>
    ''' The outline and the data folder are read before the live measurements, which reload and
    ''' plot the dive's data file through them.
    ''' </summary>
    Private Sub LoadFromXmlNode(node As XmlNode) Implements IXmlObject.LoadFromXmlNode
        ' Reset first, so a dive that failed to load before is judged only by this node.
        _XmlLoadingFailed = False
        If node Is Nothing Then
            _XmlLoadingFailed = True
            Return
        End If
        ID = XmlUtilities.LoadElement_String(node, NameOf(ID))
        ' Data without a Rev0ID falls back to the dive's own ID, which treats it as revision 0 of
        ' itself.
        Rev0ID = XmlUtilities.LoadElement_String(node, NameOf(Rev0ID), ID)
        RevNum = XmlUtilities.LoadElement_Integer(node, NameOf(RevNum), 0)
        ' A missing date reads as Date.MinValue.
        RevDate = XmlUtilities.LoadElement_Date(node, NameOf(RevDate), Date.MinValue)
        Creation = XmlUtilities.LoadElement_Date(node, NameOf(Creation), Date.MinValue)
        SystemID = XmlUtilities.LoadElement_String(node, NameOf(SystemID))
        SystemName = XmlUtilities.LoadElement_String(node, NameOf(SystemName))
        DiveNumberPrefix = XmlUtilities.LoadElement_String(node, NameOf(DiveNumberPrefix))
        DiveNumber = XmlUtilities.LoadElement_Double(node, NameOf(DiveNumber), 0)
        DiveDataFolderPath = XmlUtilities.LoadElement_String(node, NameOf(DiveDataFolderPath))
        ' A missing Diver or Project element leaves the property Nothing.
        If node(NameOf(Diver)) IsNot Nothing Then Diver = New AxEmployee(node(NameOf(Diver)))
        If node(NameOf(Project)) IsNot Nothing Then Project = New DiveProject(node(NameOf(Project)))
        ' A missing Team element still gives an empty team. Its own XmlLoadingFailed is set, but
        ' that flag is not passed on to the dive.
        Team = New DiveTeam(node(NameOf(Team)))
        ' Outline is always assigned, as an empty outline when the element is missing.
        If node(NameOf(Outline)) IsNot Nothing Then Outline = New DecoLibrary.DiveOutline(node(NameOf(Outline))) Else Outline = New DecoLibrary.DiveOutline
        LiveMeasurements = New LiveMeasurements(Me, node(NameOf(LiveMeasurements)))
        DiveComments = TimeStampedString.LoadList(node(NameOf(DiveComments)))
        BailoutValues = TimeStampedString.LoadList(node(NameOf(BailoutValues)))
        ' Only a missing or empty ID marks the whole dive as failed. Failures in its parts do not.
        If String.IsNullOrEmpty(ID) Then _XmlLoadingFailed = True
    End Sub
#End Region

End Class

''' <summary>
''' The people of a dive besides its diver: supervisor, up to four named divers, and lists of other
''' divers, tenders and others (with their role).
''' </summary>
Public Class DiveTeam
    Implements IXmlObject

    ''' <summary>
    ''' The four numbered divers are single slots. Any further divers go in OtherDivers.
    ''' </summary>
    Public Property Supervisor As Employee
    Public Property Diver1 As Diver
    Public Property Diver2 As Diver
    Public Property Diver3 As Diver
    Public Property Diver4 As Diver
    Public Property OtherDivers As New List(Of Diver)
    Public Property Tenders As New List(Of Employee)
    Public Property Others As New List(Of Employee)

    Public Sub New()
    End Sub

    Public Sub New(node As XmlNode)
        LoadFromXmlNode(node)
    End Sub

    Private _XmlLoadingFailed As Boolean
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property

    Public Function CreateXmlNode(xmlDoc As XmlDocument, nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        Dim node As XmlElement = xmlDoc.CreateElement(nodename)
        If Supervisor IsNot Nothing Then node.AppendChild(Supervisor.CreateXmlNode(xmlDoc, NameOf(Supervisor)))
        If Diver1 IsNot Nothing Then node.AppendChild(Diver1.CreateXmlNode(xmlDoc, NameOf(Diver1)))
        If Diver2 IsNot Nothing Then node.AppendChild(Diver2.CreateXmlNode(xmlDoc, NameOf(Diver2)))
        If Diver3 IsNot Nothing Then node.AppendChild(Diver3.CreateXmlNode(xmlDoc, NameOf(Diver3)))
        If Diver4 IsNot Nothing Then node.AppendChild(Diver4.CreateXmlNode(xmlDoc, NameOf(Diver4)))
        ' Each list item is written as a direct child named after its list, with no wrapper
        ' element. Loading reads them back by that name with SelectNodes, in the same order.
        For Each d As Diver In OtherDivers
            node.AppendChild(d.CreateXmlNode(xmlDoc, NameOf(OtherDivers)))
        Next
        For Each e As Employee In Tenders
            node.AppendChild(e.CreateXmlNode(xmlDoc, NameOf(Tenders)))
        Next
        For Each e As Employee In Others
            node.AppendChild(e.CreateXmlNode(xmlDoc, NameOf(Others)))
        Next
        Return node
    End Function

    ''' <summary>
    ''' The lists are added to, not replaced. On a newly constructed team they start empty.
    ''' </summary>
    Private Sub LoadFromXmlNode(node As XmlNode) Implements IXmlObject.LoadFromXmlNode
        _XmlLoadingFailed = False
        ' A Nothing node gives an empty team, flagged as failed.
        If node Is Nothing Then
            _XmlLoadingFailed = True
            Return
        End If
        If node(NameOf(Supervisor)) IsNot Nothing Then Supervisor = New Employee(node(NameOf(Supervisor)))
        If node(NameOf(Diver1)) IsNot Nothing Then Diver1 = New Diver(node(NameOf(Diver1)))
        If node(NameOf(Diver2)) IsNot Nothing Then Diver2 = New Diver(node(NameOf(Diver2)))
        If node(NameOf(Diver3)) IsNot Nothing Then Diver3 = New Diver(node(NameOf(Diver3)))
        If node(NameOf(Diver4)) IsNot Nothing Then Diver4 = New Diver(node(NameOf(Diver4)))
        For Each n As XmlNode In node.SelectNodes(NameOf(OtherDivers))
            OtherDivers.Add(New Diver(n))
        Next
        For Each n As XmlNode In node.SelectNodes(NameOf(Tenders))
            Tenders.Add(New Employee(n))
        Next
        For Each n As XmlNode In node.SelectNodes(NameOf(Others))
            Others.Add(New Employee(n))
        Next
    End Sub

End Class

''' <summary>
''' A text with the time it was written: dive comments (Value) and bailout values (Value with its
''' pressure unit in Value2).
''' </summary>
Public Class TimeStampedString
    Inherits ObservableObject

    Public Property TimeStamp As Date
    Public Property Value As String
    Public Property Value2 As String

    ''' <summary>
    ''' A new entry is stamped with the time it is created.
    ''' </summary>
    Public Sub New()
        TimeStamp = Now
    End Sub

    Public Sub New(value As String, value2 As String)
        Me.New()
        Me.Value = value
        Me.Value2 = value2
    End Sub

    ''' <summary>
    ''' Writes one element named nodename, holding one TimeStampedString element per item. Each of
    ''' those has TimeStamp, Value and Value2 children. An empty list still writes the empty
    ''' element.
    ''' </summary>
    Friend Shared Function CreateListNode(xmlDoc As XmlDocument, nodename As String, items As List(Of TimeStampedString)) As XmlElement
        Dim node As XmlElement = xmlDoc.CreateElement(nodename)
        For Each s As TimeStampedString In items
            Dim item As XmlElement = xmlDoc.CreateElement(NameOf(TimeStampedString))
            XmlUtilities.AppendChild(xmlDoc, item, s.TimeStamp, NameOf(TimeStamp))
            XmlUtilities.AppendChild(xmlDoc, item, s.Value, NameOf(Value))
            XmlUtilities.AppendChild(xmlDoc, item, s.Value2, NameOf(Value2))
            node.AppendChild(item)
        Next
        Return node
    End Function

    Friend Shared Function LoadList(node As XmlNode) As List(Of TimeStampedString)
        Dim res As New List(Of TimeStampedString)
        ' A missing list loads as an empty list rather than Nothing, so callers can add to it
        ' straight away.
        If node Is Nothing Then Return res
        For Each n As XmlNode In node.SelectNodes(NameOf(TimeStampedString))
            ' The constructor stamps Now first. The initializer then replaces it with the stored
            ' time, or with Date.MinValue when the element is missing.
            res.Add(New TimeStampedString With {
                .TimeStamp = XmlUtilities.LoadElement_Date(n, NameOf(TimeStamp), Date.MinValue),
                .Value = XmlUtilities.LoadElement_String(n, NameOf(Value)),
                .Value2 = XmlUtilities.LoadElement_String(n, NameOf(Value2))})
        Next
        Return res
    End Function
End Class
