' Holds a named location made of address parts plus latitude and longitude stored as strings,
' raising change notices when these are set, and writes and reads them as child elements of one
' XmlElement. A new location gets a fresh GUID as its ID, while one built from a node takes its ID
' from the XML. The shared CreateLocationNode does the writing for any instance and is what the
' overridable CreateXmlNode calls; LoadFromXmlNode reads the same tag names back. The two recovery
' flags are plain in-memory state: they raise no notices and are not saved.
Imports System.Xml
Imports DataStorageLibrary

Public Class Location
    Inherits ObservableObject
    Implements IXmlObject

#Region "Fields"
    Protected _ID As String
    Protected _Name As String
    Protected _Address As String
    Protected _City As String
    Protected _State As String
    Protected _Country As String
    Protected _ZipCode As String
    Protected _Latitude As String
    Protected _Longitude As String

    Friend DBCreated As Date
    Protected _XmlLoadingFailed As Boolean
#End Region
#Region "Properties"
    Dim _recovery_selected As Boolean = False

    Public Overridable Property ID As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
            NotifyPropertyChanged(NameOf(ID))
        End Set
    End Property
    Public Overridable Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
            NotifyPropertyChanged(NameOf(Name))
        End Set
    End Property
    Public Overridable Property Address As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            _Address = value
            NotifyPropertyChanged(NameOf(Address))
        End Set
    End Property
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            _City = value
            NotifyPropertyChanged(NameOf(City))
        End Set
    End Property
    Public Property State() As String
        Get
            Return _State
        End Get
        Set(ByVal value As String)
            _State = value
            NotifyPropertyChanged(NameOf(State))
        End Set
    End Property
    Public Property Country() As String
        Get
            Return _Country
        End Get
        Set(ByVal value As String)
            _Country = value
            NotifyPropertyChanged(NameOf(Country))
        End Set
    End Property
    Public Property ZipCode As String
        Get
            Return _ZipCode
        End Get
        Set(value As String)
            _ZipCode = value
            NotifyPropertyChanged(NameOf(ZipCode))
        End Set
    End Property
    Public Property Latitude As String
        Get
            Return _Latitude
        End Get
        Set(value As String)
            _Latitude = value
            NotifyPropertyChanged(NameOf(Latitude))
        End Set
    End Property
    Public Property Longitude As String
        Get
            Return _Longitude
        End Get
        Set(value As String)
            _Longitude = value
            NotifyPropertyChanged(NameOf(Longitude))
        End Set
    End Property


    ''' <summary>
    ''' Neither this flag nor recovery_existsindatabase raises PropertyChanged or appears in the
    ''' XML, so bindings do not see their changes and both start as False after a reload.
    ''' </summary>
    Public Property recovery_selected As Boolean
        Get
            Return _recovery_selected
        End Get
        Set(value As Boolean)
            _recovery_selected = value
        End Set
    End Property
    Private _recovery_existsindatabase As Boolean = False
    Public Property recovery_existsindatabase As Boolean
        Get
            Return _recovery_existsindatabase
        End Get
        Set(value As Boolean)
            _recovery_existsindatabase = value
        End Set
    End Property

#End Region
#Region "Load and Save Project From XML"

    Public Sub New()
        ' Only the ID is set here; every other text property starts as Nothing.
        _ID = System.Guid.NewGuid.ToString

    End Sub

    Public Sub New(ByVal node As XmlNode)
        LoadFromXmlNode(node)
    End Sub
    Friend Function ClonetoLocation() As Location
        ' The constructor first gives the new instance its own GUID, and the initializer then
        ' replaces it with this ID, so the clone shares the same identity. DBCreated and the
        ' recovery flags are not copied.
        Return New Location With {._ID = ID, ._Name = Name, ._Address = Address, ._City = City, ._State = State,
          ._Country = Country, ._ZipCode = ZipCode, ._Latitude = Latitude, ._Longitude = Longitude}
    End Function
    Friend Sub CopyFromLocation(ByVal loc As Location)
        ' A Nothing source is ignored. The fields are written directly, so no change notices are
        ' raised, and this instance keeps its own recovery flags and DBCreated.
        If loc Is Nothing Then Exit Sub
        With loc
            _ID = .ID
            _Name = .Name
            _Address = .Address
            _City = .City
            _State = .State
            _Country = .Country
            _ZipCode = .ZipCode
            _Latitude = .Latitude
            _Longitude = .Longitude

        End With
    End Sub


    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property
    Public Overridable Function CreateXmlNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal nodename As String) As System.Xml.XmlElement Implements IXmlObject.CreateXmlNode
        Return CreateLocationNode(Me, xmlDoc, nodename)
    End Function
    Public Shared Function CreateLocationNode(ByVal loc As Location, ByVal xmlDoc As System.Xml.XmlDocument, ByVal nodename As String) As System.Xml.XmlElement
        ' Returns Nothing for a Nothing location, so callers that append the result must check for
        ' that case.
        If loc Is Nothing Then Return Nothing
        Dim nde As XmlElement = xmlDoc.CreateElement(nodename)

        ' Tags come from the property names through NameOf. Renaming a property changes its tag,
        ' and LoadFromXmlNode would then no longer find that value in existing files.
        AppendChild(xmlDoc, nde, loc.ID, NameOf(ID))
        AppendChild(xmlDoc, nde, loc.Name, NameOf(Name))
        AppendChild(xmlDoc, nde, loc.Address, NameOf(Address))
        AppendChild(xmlDoc, nde, loc.City, NameOf(City))
        AppendChild(xmlDoc, nde, loc.State, NameOf(State))
        AppendChild(xmlDoc, nde, loc.Country, NameOf(Country))
        AppendChild(xmlDoc, nde, loc.ZipCode, NameOf(ZipCode))
        AppendChild(xmlDoc, nde, loc.Latitude, NameOf(Latitude))
        AppendChild(xmlDoc, nde, loc.Longitude, NameOf(Longitude))
        Return nde
    End Function
    Protected Overridable Sub LoadFromXmlNode(ByVal node As System.Xml.XmlNode) Implements IXmlObject.LoadFromXmlNode
        _XmlLoadingFailed = False
        ' Only a Nothing node marks the load as failed; missing child elements do not, whereas
        ' AxProject also fails when the ID, name or path is missing.
        If node Is Nothing Then
            _XmlLoadingFailed = True
            Exit Sub
        End If
        With CType(node, XmlElement)
            Me._ID = LoadElement_String(node, NameOf(ID))
            Me._Name = LoadElement_String(node, NameOf(Name))
            Me._Address = LoadElement_String(node, NameOf(Address))
            Me._City = LoadElement_String(node, NameOf(City))
            Me._State = LoadElement_String(node, NameOf(State))
            Me._Country = LoadElement_String(node, NameOf(Country))
            Me._ZipCode = LoadElement_String(node, NameOf(ZipCode))
            Me._Latitude = LoadElement_String(node, NameOf(Latitude))
            Me._Longitude = LoadElement_String(node, NameOf(Longitude))

        End With
    End Sub

#End Region

End Class
