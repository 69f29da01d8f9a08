Imports System.Xml
Imports DataStorageLibrary

''' <summary>
''' Staff record that raises change notifications and reads and writes itself as XML through
''' IXmlObject.
''' </summary>
Public Class Employee
    Inherits ObservableObject
    Implements IXmlObject

#Region "Properties"
    ''' <summary>
    ''' Version 3.1.0
    ''' </summary>
    Protected _ID As String                 'Version 3.1.0
    ''' <summary>
    ''' Version 3.0.0
    ''' </summary>
    Protected _FirstName As String          'Version 3.0.0
    ''' <summary>
    ''' Version 3.0.0
    ''' </summary>
    Protected _MiddleName As String         'Version 3.0.0
    ''' <summary>
    ''' Version 3.0.0
    ''' </summary>
    Protected _LastName As String           'Version 3.0.0

    ''' <summary>
    ''' Version 3.8.0
    ''' </summary>
    Protected _BirthDate As Date      'Version 3.8.0
    ''' <summary>
    ''' Version 3.21.0
    ''' </summary>
    Protected _OtherRole As String          'Version 3.21.0

    ''' <summary>
    ''' Set by LoadFromXmlNode. It is true when the node was missing or no ID was read, so callers
    ''' can tell a usable record from a failed load.
    ''' </summary>
    Protected _XmlLoadingFailed As Boolean

    Public Overridable Property ID As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
            NotifyPropertyChanged("")
        End Set
    End Property

    Public Overridable Property FirstName As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
            NotifyPropertyChanged("")
            NotifyPropertyChanged("")
        End Set
    End Property

    Public Overridable Property MiddleName As String
        Get
            Return _MiddleName
        End Get
        Set(ByVal value As String)
            _MiddleName = value
            NotifyPropertyChanged("")
            NotifyPropertyChanged("")
        End Set
    End Property

    Public Overridable Property LastName As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
            NotifyPropertyChanged("")
            NotifyPropertyChanged("")
        End Set
    End Property

    Public Overridable Property BirthDate As Date
        Get
            Return _BirthDate
        End Get
        Set(ByVal value As Date)
            _BirthDate = value
            NotifyPropertyChanged("")
        End Set
    End Property

    ''' <summary>
    ''' Built on every read from the three name parts and the current NameFormat setting, so it
    ''' follows a settings change without a stored copy.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return StringUtilities.NameTs(FirstName, MiddleName, LastName, AppData.Settings().NameFormat)
        End Get
    End Property

    Public Property OtherRole As String
        Get
            Return _OtherRole
        End Get
        Set(ByVal value As String)
            _OtherRole = value
            NotifyPropertyChanged("")
        End Set
    End Property
#End Region

#Region "Recovery"
    ''' <summary>
    ''' Version 3.14.0 – When inserting employees – Does a record with the same Employee ID exist in the database? Upper case name changes to be detected.
    ''' </summary>
    Public Property recovery_existsindatabase As Boolean = False
    Public Property recovery_selected As Boolean = False
    ''' <summary>
    ''' Version 3.14.0 – After insert into database. 
    ''' </summary>
    Public Property recovery_inserted As Boolean = False
    ''' <summary>
    ''' Version 3.14.0 – To record which records were merged.
    ''' </summary>
    Public Property recovery_mergedemps As List(Of Employee) = New List(Of Employee)
#End Region

#Region "Dive Log Xml"
    ''' <summary>
    ''' Version 3.28.0 – Dive log Xml. The last time this employee entered or left the chamber.
    ''' </summary>
    Friend dlxml_chamberstatuschange As Date = Date.MinValue
    ''' <summary>
    ''' Version 3.29.0 – Dive log Xml. Reference to the original employee in this dive log.
    ''' </summary>
    Friend dlxml_originalref As Employee = Nothing
#End Region

#Region "Constructors"
    ''' <summary>
    ''' A new record starts with a fresh GUID string as its ID.
    ''' </summary>
    Public Sub New()

        'ID
        _ID = System.Guid.NewGuid().ToString()
        ' Date only, with the time of day dropped. This matches the fallback LoadFromXmlNode uses
        ' when the birth date is absent.
        _BirthDate = New Date(Now.Year, Now.Month, Now.Day)
    End Sub

    ''' <summary>
    ''' Version 2.0.0
    ''' </summary>
    Public Sub New(ByVal node As XmlNode)
        MyBase.New()

        ' No GUID is made on this path. The ID comes only from the node, and XmlLoadingFailed
        ' reports when none was found.
        LoadFromXmlNode(node)
    End Sub
#End Region

#Region "Subroutines"

    ''' <summary>
    ''' Version 3.28.0 – Dive log Xml. Replaces a dive log employee with an existing employee.
    ''' </summary>
    Friend Sub dlxmlReplaceWithExistingEmp(ByVal emp As Employee)
        ' A null argument leaves this record unchanged. The copy goes straight to the fields, so
        ' no change notification is raised, and the dlxml_ and recovery_ members are kept.
        If emp IsNot Nothing Then
            _ID = emp.ID
            _FirstName = emp.FirstName
            _MiddleName = emp.MiddleName
            _LastName = emp.LastName
            _BirthDate = emp.BirthDate
            _OtherRole = emp.OtherRole
        End If
    End Sub
    ''' <summary>
    ''' Version 3.18.0 – To Dive Log Xml. 
    ''' </summary>
    Friend Sub dlxmlReplaceID(ByVal newid As String)
        ' Writes the field directly, so no change notification is raised.
        _ID = newid
    End Sub

    ''' <remarks>Version 3.14.0 (13.11.2018) – Workaround for the problem that the field "inserted" is not available in the dive log xml.</remarks>
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' Version 2.12.0
    ''' </summary>
    Public Overridable Function CreateXmlNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        ' Delegates so a derived class can override this and still call CreateEmployeeNode for the
        ' employee part.
        Return CreateEmployeeNode(xmlDoc, nodename)
    End Function

    ''' <summary>
    ''' Version 2.12.0
    ''' </summary>
    Public Function CreateEmployeeNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement

        ' Six children are written in a fixed order: ID, first, middle and last name, birth date,
        ' other role. LoadFromXmlNode reads the same six fields.
        Dim elem As XmlElement = xmlDoc.CreateElement(nodename)

        XmlUtilities.AppendChild(xmlDoc, elem, ID, "")

        XmlUtilities.AppendChild(xmlDoc, elem, FirstName, "")

        XmlUtilities.AppendChild(xmlDoc, elem, MiddleName, "")

        XmlUtilities.AppendChild(xmlDoc, elem, LastName, "")

        XmlUtilities.AppendChild(xmlDoc, elem, BirthDate, "")

        XmlUtilities.AppendChild(xmlDoc, elem, OtherRole, "")

        Return elem
    End Function

    ''' <summary>
    '''     Initializes the object from the XML node.
    '''     The default implementation ignores all child nodes in node.
    '''     This function must be overridden by derived classes that contain child objects.
    ''' </summary>
    ''' <remarks>
    '''     Version 3.14.0 (13.11.2018) – Workaround for the problem that the field "inserted" is not available in the dive log xml.
    '''     Version 3.21.0 (18.03.2019) - Other role
    ''' </remarks>
    Protected Overridable Sub LoadFromXmlNode(ByVal node As XmlNode)
        ' Reset first so that reloading an existing object does not keep an earlier failure.
        _XmlLoadingFailed = False

        ' A missing node leaves every field as it was. Otherwise, a missing birth date falls back
        ' to today at midnight.
        If node Is Nothing Then
            _XmlLoadingFailed = True
            Exit Sub
        Else
            'ID
            _ID = XmlUtilities.LoadElement_String(node, "")

            'FirstName
            _FirstName = XmlUtilities.LoadElement_String(node, "")

            'MiddleName
            _MiddleName = XmlUtilities.LoadElement_String(node, "")

            'LastName
            _LastName = XmlUtilities.LoadElement_String(node, "")

            'BirthDate
            _BirthDate = XmlUtilities.LoadElement_Date(node, "", New Date(Now.Year, Now.Month, Now.Day))

            'OtherRole
            _OtherRole = XmlUtilities.LoadElement_String(node, "")
        End If

        ' A node without an ID counts as failed even if the other fields loaded. In VB, comparing
        ' a string to Nothing is also true for an empty string.
        If ID = Nothing Then _XmlLoadingFailed = True
    End Sub
    ''' <summary>
    ''' Forwards to the protected overridable sub, so overrides in derived classes also run when
    ''' loading goes through IXmlObject.
    ''' </summary>
    Private Sub IXmlObject_LoadFromXmlNode(node As XmlNode) Implements IXmlObject.LoadFromXmlNode
        LoadFromXmlNode(node)
    End Sub
#End Region

End Class
