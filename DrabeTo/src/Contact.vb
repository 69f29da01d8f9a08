Imports System.Xml
Imports DataStorageLibrary

''' <summary>
''' A person of a company (the project's company or its client), saved to XML as child elements.
''' </summary>
Public Class Contact
    Inherits ObservableObject
    Implements IXmlObject

#Region "Fields"
    ''' <summary>
    ''' This is the contact's identity. It is a fresh GUID string from New(), the source's ID in
    ''' CopyFromContact, or the ID element when read from XML. Only this field decides whether a
    ''' load counts as failed.
    ''' </summary>
    Protected _ID As String
    Protected _CompanyName As String
    Protected _FirstName As String
    Protected _LastName As String
    Protected _Address As String
    Protected _City As String
    Protected _State As String
    Protected _Country As String
    Protected _ZipCode As String
    Protected _Email As String
    Protected _PhoneNumber As String
    ''' <summary>
    ''' Only LoadFromXmlNode sets this, so a contact made with New() or filled by CopyFromContact
    ''' reports False.
    ''' </summary>
    Protected _XmlLoadingFailed As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Each setter raises PropertyChanged on every assignment, even when the value is unchanged,
    ''' because no comparison is made.
    ''' </summary>
    Public Overridable Property ID As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
            NotifyPropertyChanged(NameOf(ID))
        End Set
    End Property
    Public Overridable Property CompanyName As String
        Get
            Return _CompanyName
        End Get
        Set(ByVal value As String)
            _CompanyName = value
            NotifyPropertyChanged(NameOf(CompanyName))
        End Set
    End Property
    Public Overridable Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
            NotifyPropertyChanged(NameOf(FirstName))
            ' Name has no setter of its own, so the parts it is built from raise its change notice
            ' for it.
            NotifyPropertyChanged(NameOf(Name))
        End Set
    End Property
    Public Overridable Property LastName As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
            NotifyPropertyChanged(NameOf(LastName))
            NotifyPropertyChanged(NameOf(Name))
        End Set
    End Property
    ''' <summary>
    ''' First and last name, as far as they are set.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            ' Blank or whitespace-only parts are dropped before joining. FirstName "Ann" with
            ' LastName Nothing gives "Ann", not "Ann ", and two blank parts give an empty string.
            Return String.Join(" ", {FirstName, LastName}.Where(Function(n) Not String.IsNullOrWhiteSpace(n)))
        End Get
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
    Public Property City As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            _City = value
            NotifyPropertyChanged(NameOf(City))
        End Set
    End Property
    Public Property State As String
        Get
            Return _State
        End Get
        Set(ByVal value As String)
            _State = value
            NotifyPropertyChanged(NameOf(State))
        End Set
    End Property
    Public Property Country As String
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
        Set(ByVal value As String)
            _ZipCode = value
            NotifyPropertyChanged(NameOf(ZipCode))
        End Set
    End Property
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
            NotifyPropertyChanged(NameOf(Email))
        End Set
    End Property
    Public Property PhoneNumber As String
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal value As String)
            _PhoneNumber = value
            NotifyPropertyChanged(NameOf(PhoneNumber))
        End Set
    End Property
#End Region

#Region "Load and Save From XML"
    ''' <summary>
    ''' A new contact gets a fresh GUID as its ID.
    ''' </summary>
    Public Sub New()
        ' Guid.ToString gives the 36-character hyphenated form; all the other fields start as
        ' Nothing.
        _ID = System.Guid.NewGuid.ToString
    End Sub

    Public Sub New(ByVal node As XmlNode)
        ' LoadFromXmlNode is Overridable and runs from this constructor, so an override runs
        ' before the derived class's own field initializers and constructor body.
        LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' The ID is copied too; Nothing leaves this contact unchanged.
    ''' </summary>
    Friend Sub CopyFromContact(ByVal ct As Contact)
        ' A Nothing source returns before any field changes, so the current ID is kept.
        If ct Is Nothing Then Exit Sub
        With ct
            ' The fields are written directly, so no PropertyChanged is raised and bindings that
            ' show this contact are not told of the new values.
            _ID = .ID
            _CompanyName = .CompanyName
            _FirstName = .FirstName
            _LastName = .LastName
            _Address = .Address
            _City = .City
            _State = .State
            _Country = .Country
            _ZipCode = .ZipCode
            _Email = .Email
            _PhoneNumber = .PhoneNumber
        End With
    End Sub

    ''' <summary>
    ''' This lets callers reject a contact whose XML had no ID. The object is still constructed with
    ''' whatever fields were read.
    ''' </summary>
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property

    Public Overridable Function CreateXmlNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        ' Each element is named after its property through NameOf, and LoadFromXmlNode reads the
        ' same names. Renaming a property therefore renames its XML element, and files written
        ' before the rename no longer supply that value.
        Dim nde As XmlElement = xmlDoc.CreateElement(nodename)
        AppendChild(xmlDoc, nde, ID, NameOf(ID))
        AppendChild(xmlDoc, nde, CompanyName, NameOf(CompanyName))
        AppendChild(xmlDoc, nde, FirstName, NameOf(FirstName))
        AppendChild(xmlDoc, nde, LastName, NameOf(LastName))
        AppendChild(xmlDoc, nde, Address, NameOf(Address))
        AppendChild(xmlDoc, nde, City, NameOf(City))
        AppendChild(xmlDoc, nde, State, NameOf(State))
        AppendChild(xmlDoc, nde, Country, NameOf(Country))
        AppendChild(xmlDoc, nde, ZipCode, NameOf(ZipCode))
        AppendChild(xmlDoc, nde, Email, NameOf(Email))
        AppendChild(xmlDoc, nde, PhoneNumber, NameOf(PhoneNumber))
        Return nde
    End Function

    ''' <summary>
    ''' Only a Nothing node or a missing ID counts as a failure.
    ''' </summary>
    Protected Overridable Sub LoadFromXmlNode(ByVal node As XmlNode) Implements IXmlObject.LoadFromXmlNode
        ' This is cleared first so that a contact loaded twice reports only the outcome of the
        ' latest load.
        _XmlLoadingFailed = False
        If node Is Nothing Then
            _XmlLoadingFailed = True
            Exit Sub
        End If
        _ID = LoadElement_String(node, NameOf(ID))
        _CompanyName = LoadElement_String(node, NameOf(CompanyName))
        _FirstName = LoadElement_String(node, NameOf(FirstName))
        _LastName = LoadElement_String(node, NameOf(LastName))
        _Address = LoadElement_String(node, NameOf(Address))
        _City = LoadElement_String(node, NameOf(City))
        _State = LoadElement_String(node, NameOf(State))
        _Country = LoadElement_String(node, NameOf(Country))
        _ZipCode = LoadElement_String(node, NameOf(ZipCode))
        _Email = LoadElement_String(node, NameOf(Email))
        _PhoneNumber = LoadElement_String(node, NameOf(PhoneNumber))
        ' For strings, VB's = treats Nothing as empty, so an ID of Nothing and an empty ID both
        ' count as a failure. The other fields have already been filled in by then.
        If ID = Nothing Then _XmlLoadingFailed = True
    End Sub
#End Region

End Class
