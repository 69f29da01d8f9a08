' Extends a location with a picture path and exposes name, address and picture path as the
' reference fields used for XML saving. Each setter raises a change notice for the property and
' for the reference property that mirrors it, so bound views of either stay current. Saving writes
' those reference elements on top of the base node, and loading reads them back with older element
' names as fallbacks.
Imports System.Xml
Imports DataStorageLibrary

Public Class AxLocation
    Inherits Location
    Implements ISavableXml


#Region "Properties"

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
    ''' The setter also notifies RefName, because RefName returns Name.
    ''' </summary>
    Public Overrides Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            NotifyPropertyChanged(NameOf(Name))
            NotifyPropertyChanged(NameOf(RefName))
        End Set
    End Property

    Public Overrides Property Address As String
        Get
            Return _Address
        End Get
        Set(value As String)
            _Address = value
            NotifyPropertyChanged(NameOf(Address))
            NotifyPropertyChanged(NameOf(RefText1))
        End Set
    End Property

    Private m_strPicturePath As String
    ''' <summary>
    ''' Kept here rather than in the base class; RefText2 reads it, so its setter notifies both
    ''' properties.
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

#End Region

#Region "Relationship Properties"

    Public ReadOnly Property RefName As String Implements ISavableXml.RefName
        Get
            Return Name
        End Get
    End Property
    Public ReadOnly Property RefText1 As String Implements ISavableXml.RefText1
        Get
            Return Address
        End Get
    End Property
    Public ReadOnly Property RefText2 As String Implements ISavableXml.RefText2
        Get
            Return PicturePath
        End Get
    End Property
    ''' <summary>
    ''' No time stamp is kept, so this always yields the default Date value.
    ''' </summary>
    Public ReadOnly Property RefTimeStamp As Date Implements ISavableXml.RefTimeStamp
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region "Constructor"

    Friend Sub New()
        MyBase.New
    End Sub

    Friend Sub New(ByVal node As XmlNode)
        Me.LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' Copies the base location fields directly, so no change notices are raised; PicturePath stays
    ''' unset because a plain Location has none.
    ''' </summary>
    Friend Sub New(ByVal _l As Location)
        Me._ID = _l.ID
        Me._Name = _l.Name
        Me._Address = _l.Address
        Me._City = _l.City
        Me._State = _l.State
        Me._Country = _l.Country
        Me._ZipCode = _l.ZipCode
        Me._Latitude = _l.Latitude
        Me._Longitude = _l.Longitude
    End Sub
#End Region

#Region "Xml Support"

    Public Overrides Function CreateXmlNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal nodename As String) As System.Xml.XmlElement
        Dim parent_node As XmlElement = MyBase.CreateXmlNode(xmlDoc, nodename)
        XmlUtilities.AppendChild(xmlDoc, parent_node, RefName, NameOf(RefName))
        XmlUtilities.AppendChild(xmlDoc, parent_node, RefText1, NameOf(RefText1))
        XmlUtilities.AppendChild(xmlDoc, parent_node, RefText2, NameOf(RefText2))
        ' The time stamp is written under the element name CallDate rather than RefTimeStamp.
        XmlUtilities.AppendChild(xmlDoc, parent_node, RefTimeStamp, "CallDate")
        Return parent_node
    End Function

    Protected Overrides Sub LoadFromXmlNode(ByVal node As XmlNode)
        MyBase.LoadFromXmlNode(node)

        If XmlLoadingFailed = False Then
            ' Element names are tried in array order; for example, Address takes RefText1 if
            ' present, else Address, else Street, and falls back to Nothing.
            Me._Name = XmlUtilities.LoadElement_String(node, {NameOf(RefName), NameOf(Name)}, Nothing)
            Me._Address = XmlUtilities.LoadElement_String(node, {NameOf(RefText1), NameOf(Address), "Street"}, Nothing)
            Me.m_strPicturePath = XmlUtilities.LoadElement_String(node, {NameOf(RefText2), NameOf(PicturePath)}, Nothing)
            ' In VB an empty ID also equals Nothing, so a node without a usable ID marks the load
            ' as failed.
            If ID = Nothing Then _XmlLoadingFailed = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A null source leaves this object unchanged; fields are set directly, so no change notices
    ''' are raised.
    ''' </summary>
    Friend Sub Copy(lax As AxLocation)
        If lax Is Nothing Then Return
        _ID = lax.ID
        _Name = lax.Name
        _Address = lax.Address
        _City = lax.City
        _State = lax.State
        _Country = lax.Country
        _ZipCode = lax.ZipCode
        _Latitude = lax.Latitude
        _Longitude = lax.Longitude
        Me.m_strPicturePath = lax.PicturePath
    End Sub

End Class
