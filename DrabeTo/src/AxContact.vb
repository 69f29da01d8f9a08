Imports System.Xml
Imports DataStorageLibrary

''' <summary>
''' A contact kept in the contacts store, with the picture (the company logo) the dive log prints.
''' </summary>
Public Class AxContact
    Inherits Contact
    Implements ISavableXml

    Private m_strPicturePath As String

    ''' <summary>
    ''' Backs onto the base class's field and raises change notification for the binding.
    ''' </summary>
    Public Overrides Property ID As String Implements ISavableXml.ID
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
            NotifyPropertyChanged(NameOf(ID))
        End Set
    End Property
    ''' <summary>
    ''' RefName returns CompanyName, so a change to CompanyName also notifies RefName.
    ''' </summary>
    Public Overrides Property CompanyName As String
        Get
            Return _CompanyName
        End Get
        Set(value As String)
            _CompanyName = value
            NotifyPropertyChanged(NameOf(CompanyName))
            NotifyPropertyChanged(NameOf(RefName))
        End Set
    End Property
    ''' <summary>
    ''' The path is also exposed as RefText2, which is notified together with it.
    ''' </summary>
    Public Property PicturePath As String
        Get
            Return m_strPicturePath
        End Get
        Set(value As String)
            m_strPicturePath = value
            NotifyPropertyChanged(NameOf(PicturePath))
            NotifyPropertyChanged(NameOf(RefText2))
        End Set
    End Property

#Region "Relationship Properties"
    Public ReadOnly Property RefName As String Implements ISavableXml.RefName
        Get
            Return CompanyName
        End Get
    End Property
    Public ReadOnly Property RefText1 As String Implements ISavableXml.RefText1
        Get
            Return Name
        End Get
    End Property
    Public ReadOnly Property RefText2 As String Implements ISavableXml.RefText2
        Get
            Return PicturePath
        End Get
    End Property
    Public ReadOnly Property RefTimeStamp As Date Implements ISavableXml.RefTimeStamp
        Get
            ' Contacts have no timestamp, so this gives the default Date value.
            Return Nothing
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Callers should check XmlLoadingFailed afterwards.
    ''' </summary>
    Public Sub New(ByVal node As XmlNode)
        ' The overridden LoadFromXmlNode runs, which reads the base data and then the picture
        ' path.
        Me.LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' A Nothing source leaves this contact unchanged. The picture path is written to the field, so
    ''' no change notification is raised for it.
    ''' </summary>
    Friend Sub Copy(ct As AxContact)
        If ct Is Nothing Then Return
        CopyFromContact(ct)
        m_strPicturePath = ct.PicturePath
    End Sub

    Public Overrides Function CreateXmlNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement
        Dim parent_node As XmlElement = MyBase.CreateXmlNode(xmlDoc, nodename)
        ' PicturePath is appended after the base class's elements, under the same node.
        XmlUtilities.AppendChild(xmlDoc, parent_node, PicturePath, NameOf(PicturePath))
        Return parent_node
    End Function

    Protected Overrides Sub LoadFromXmlNode(ByVal node As XmlNode)
        MyBase.LoadFromXmlNode(node)
        ' The picture path is read only when the base data loaded. Otherwise it stays unset. A
        ' missing element gives Nothing.
        If XmlLoadingFailed = False Then
            m_strPicturePath = XmlUtilities.LoadElement_String(node, NameOf(PicturePath), Nothing)
        End If
    End Sub

End Class
