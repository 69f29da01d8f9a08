' Represents one saved project record: its ID, name, save path, creation and last-load times,
' duplicate-log settings and the DiveProject that pools its logger data, and round-trips all of it
' through an XmlElement. A project is built either from arguments, which create a new GUID and
' stamp both dates with Now, or from a node through LoadFromXmlNode. The Ref* properties mirror
' Name, Path, Created and LastLoaded for ISavableXml, so each setter raises change notices for
' both the property and its Ref twin. Both construction paths take the DiveProject from the
' application's current project when one exists, and otherwise create an empty one keyed to this
' project's ID.
Imports DataStorageLibrary
Imports System.Xml
Imports AppCommon

Public Class AxProject
    Inherits ObservableObject
    Implements ISavableXml
#Region "Fields"
    Private _id As String
    Private _name As String
    Private _lastloaded As Date
    Private _path As String
    Private _createdstring As String 'so that the string will remain the same on each call hence avoiding a continuous dirty file if date is recalculated
    Private _created As Date
    Private _logduplicates As Boolean
    Private _logduplicatepath As String
        ''' <summary>
        ''' Set by both constructors and never replaced afterwards; it stays Nothing only when
        ''' LoadFromXmlNode receives a Nothing node.
        ''' </summary>
        Private _diveproject As DiveProject
        ''' <summary>
        ''' XmlLoadingFailed is set if any of project ID, project Name, project path cannot be found
        ''' </summary>
    Private _xmlloadingfailed As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' unique identified for project
    ''' </summary>
    Public Property ID As String Implements ISavableXml.ID
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
            NotifyPropertyChanged(NameOf(ID))
        End Set
    End Property
    ''' <summary>
    ''' name of project
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
            NotifyPropertyChanged(NameOf(Name))
            ' RefName returns Name, so anything bound to RefName must also be told that it
            ' changed.
            NotifyPropertyChanged(NameOf(RefName))
        End Set
    End Property

    ''' <summary>
    ''' Date the project was last loaded
    ''' </summary>
    Public Property LastLoaded() As Date
        Get
            Return _lastloaded
        End Get
        Set(ByVal value As Date)
            _lastloaded = value
            NotifyPropertyChanged(NameOf(LastLoaded))
            ' RefTimeStamp returns LastLoaded, and RefText1 below returns Path, so each of these
            ' setters also announces the Ref property.
            NotifyPropertyChanged(NameOf(RefTimeStamp))
        End Set
    End Property
    ''' <summary>
    ''' Path where project is saved
    ''' </summary>
    Public Property Path As String
        Get
            Return _path
        End Get
        Set(value As String)
            _path = value
            NotifyPropertyChanged(NameOf(Path))
            NotifyPropertyChanged(NameOf(RefText1))
        End Set
    End Property
    ''' <summary>
    ''' Date the project was created
    ''' </summary>
    Public ReadOnly Property Created As Date
        Get
            Return _created
        End Get
    End Property
    ''' <summary>
    ''' True if duplicate logs are to be tracked when loggers are recovered for this project.
    ''' </summary>
    Public ReadOnly Property LogDuplicates As Boolean
        Get
            Return _logduplicates
        End Get
    End Property
    ''' <summary>
    ''' Path where duplicate logs are exported.
    ''' </summary>
    Public ReadOnly Property LogDuplicatePath As String
        Get
            Return _logduplicatepath
        End Get
    End Property
    ''' <summary>
    ''' Dive Project with all data pooled from loggers for project
    ''' </summary>
    Public ReadOnly Property DiveProject As DiveProject
        Get
            Return _diveproject
        End Get
    End Property

#End Region
#Region "Ref Properties"
    Public ReadOnly Property RefName As String Implements ISavableXml.RefName
        Get
            Return Name
        End Get
    End Property
    Public ReadOnly Property RefText1 As String Implements ISavableXml.RefText1
        Get
            Return Path
        End Get
    End Property
    Public ReadOnly Property RefText2 As String Implements ISavableXml.RefText2
        Get
            ' A Date compared to Nothing is tested against its default value (year 1). Created
            ' holds that value when the XML had no Created element, and the string read from
            ' RefText2 is then returned unchanged. Otherwise the string is rebuilt from Created
            ' using the current date format and cached.
            If Created = Nothing Then
                Return _createdstring
            Else
                _createdstring = StringUtilities.DateTS(Me.Created, Globals.Settings.DateFormat)
                Return _createdstring
            End If
        End Get
    End Property
    Public ReadOnly Property RefTimeStamp As Date Implements ISavableXml.RefTimeStamp
        Get
            Return LastLoaded
        End Get
    End Property
#End Region

    Public Sub New(ByVal projectname As String, ByVal projectpath As String, ByVal copycurrent As Boolean, Optional ByVal logduplicates As Boolean = True, Optional ByVal logduplicatepath As String = "")
        _id = System.Guid.NewGuid.ToString
        _name = projectname
        _lastloaded = Now
        _created = Now
        _path = projectpath
        _logduplicates = logduplicates
        _logduplicatepath = logduplicatepath
        ' An empty or whitespace export path falls back to the global log export path only when
        ' duplicate logging is on. With logduplicates False, the given path is kept even if it is
        ' empty.
        If LogDuplicates And String.IsNullOrWhiteSpace(LogDuplicatePath) Then
            _logduplicatepath = Globals.Settings.LogExportPath
        End If
        ' copycurrent is passed only to the DiveProject built from the current project. When there
        ' is no current project, or it has no DiveProject, the flag is ignored and an empty
        ' DiveProject tied to the new ID is created.
        If Globals.Main.MyProject IsNot Nothing AndAlso Globals.Main.MyProject.DiveProject IsNot Nothing Then
            _diveproject = New DiveProject(Globals.Main.MyProject, _id, copycurrent)
        Else
            _diveproject = New DiveProject(_id)
        End If
    End Sub
    Public Sub New(ByVal node As XmlNode)
        LoadFromXmlNode(node)
    End Sub

    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _xmlloadingfailed
        End Get
    End Property
    Public Function CreateXmlNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode

        Dim nde As XmlElement = xmlDoc.CreateElement(nodename)
        ' Both the Ref* elements and the plain ones are written. Tag names come from NameOf, so
        ' renaming a property changes its tag, and LoadFromXmlNode would then no longer find that
        ' value in existing files.
        AppendChild(xmlDoc, nde, ID, NameOf(ID))
        AppendChild(xmlDoc, nde, RefName, NameOf(RefName))
        AppendChild(xmlDoc, nde, RefText1, NameOf(RefText1))
        AppendChild(xmlDoc, nde, RefText2, NameOf(RefText2))
        AppendChild(xmlDoc, nde, RefTimeStamp, NameOf(RefTimeStamp))
        AppendChild(xmlDoc, nde, Name, NameOf(Name))
        AppendChild(xmlDoc, nde, LastLoaded, NameOf(LastLoaded))
        AppendChild(xmlDoc, nde, Created, NameOf(Created))
        AppendChild(xmlDoc, nde, Path, NameOf(Path))
        AppendChild(xmlDoc, nde, LogDuplicates, NameOf(LogDuplicates))
        AppendChild(xmlDoc, nde, LogDuplicatePath, NameOf(LogDuplicatePath))
        ' False only for a project loaded from a Nothing node.
        If Me.DiveProject IsNot Nothing Then
            nde.AppendChild(Me.DiveProject.CreateXmlNode(xmlDoc, NameOf(DiveProject)))
        End If
        Return nde

    End Function

    Protected Sub LoadFromXmlNode(ByVal node As XmlNode) Implements IXmlObject.LoadFromXmlNode
        _xmlloadingfailed = False
        If node Is Nothing Then _xmlloadingfailed = True : Exit Sub
        With CType(node, XmlElement)
            _id = LoadElement_String(node, NameOf(ID))
            ' Each of these reads is given both the Ref tag and the plain tag, which are the two
            ' elements CreateXmlNode writes for the same value.
            _name = LoadElement_String(node, {NameOf(RefName), NameOf(Name)})
            _path = LoadElement_String(node, {NameOf(RefText1), NameOf(Path)})
            ' A missing last-load time defaults to Now. A missing Created stays at the default
            ' Date, which RefText2 takes as a signal to return the stored string.
            _lastloaded = LoadElement_Date(node, {NameOf(RefTimeStamp), NameOf(LastLoaded)}, Now)
            _createdstring = LoadElement_String(node, NameOf(RefText2))
            _created = LoadElement_Date(node, NameOf(Created), Nothing)
            _logduplicates = LoadElement_Boolean(node, NameOf(LogDuplicates), True)
            ' When these elements are missing, duplicate logging is on and logs go to the global
            ' log export path.
            _logduplicatepath = LoadElement_String(node, NameOf(LogDuplicatePath), Globals.Settings.LogExportPath)

            Dim found As Boolean = False
            Dim nde As XmlNode = node.SelectSingleNode(NameOf(DiveProject))
            found = False
            If nde IsNot Nothing Then
                _diveproject = New DiveProject(nde)
                If Not Me.DiveProject.XmlLoadingFailed Then found = True
            End If
            ' A missing DiveProject element, or one whose own load failed, is replaced rather than
            ' kept. _id is read before this step because the replacement is tied to it. A
            ' replacement built from the current project always gets True as its copy flag.
            If Not found Then
                If Globals.Main.MyProject IsNot Nothing AndAlso Globals.Main.MyProject.DiveProject IsNot Nothing Then
                    _diveproject = New DiveProject(Globals.Main.MyProject, Me.ID, True)
                Else
                    _diveproject = New DiveProject(_id)
                End If

            End If
            ' In VB, a String equals Nothing when it is either Nothing or empty. An empty ID, name
            ' or path element therefore also marks the load as failed. The check runs after the
            ' DiveProject is assigned, so a project that failed to load still carries one.
            If _id = Nothing Or _name = Nothing Or _path = Nothing Then _xmlloadingfailed = True
        End With
    End Sub

End Class
