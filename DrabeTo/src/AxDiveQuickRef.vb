' Keeps a small summary of a dive: its ID, a name made from the dive's prefix and number, the
' first level's depth with its unit, the total bottom time and a timestamp. The summary is built
' from a full AxDive or read back from an XML node. Update rebuilds the texts from a dive and
' raises change notifications. CreateXmlNode and LoadFromXmlNode use the same five element keys,
' so they must change together.
Imports DataStorageLibrary

Public Class AxDiveQuickRef
    Inherits ObservableObject : Implements ISavableXml

#Region " Values, constructors "

    Public Property ID As String Implements ISavableXml.ID

    Private _refName As String
    Public ReadOnly Property RefName As String Implements ISavableXml.RefName
        Get
            Return _refName
        End Get
    End Property

    Private _refText1 As String
    Public ReadOnly Property RefText1 As String Implements ISavableXml.RefText1
        Get
            Return _refText1
        End Get
    End Property

    Private _refText2 As String
    Public ReadOnly Property RefText2 As String Implements ISavableXml.RefText2
        Get
            Return _refText2
        End Get
    End Property

    Private _refTimeStamp As DateTime
    Public ReadOnly Property RefTimeStamp As DateTime Implements ISavableXml.RefTimeStamp
        Get
            Return _refTimeStamp
        End Get
    End Property

    ''' <summary>
    ''' The formatting here is the same as in Update, so any change to how the texts are built must
    ''' be made in both places.
    ''' </summary>
    Public Sub New(d As AxDive)
        Me.ID = d.ID
        ' DoubleTS gets 0 for the dive number and 1 for the depth on the next line, which is the
        ' only difference between the two calls.
        _refName = d.DiveNumberPrefix & SecuredStrings.Items.Separator() & StringUtilities.DoubleTS(d.DiveNumber, 0)
        _refText1 = StringUtilities.DoubleTS(d.Outline.FirstLevel.Depth, 1) & SecuredStrings.Items.Separator() & d.Outline.DecoTableManager.FamilyDetail.DepthUnitStr
        _refText2 = StringUtilities.TimeDoubleTS(d.Outline.TotalBottomTime)
        _refTimeStamp = d.RefTimeStamp
    End Sub

    ''' <summary>
    ''' A Nothing node leaves every field at its default and sets XmlLoadingFailed instead of
    ''' throwing.
    ''' </summary>
    Public Sub New(node As System.Xml.XmlNode)
        Me.LoadFromXmlNode(node)
    End Sub

    ''' <summary>
    ''' ID is left unchanged, so the summary stays tied to the dive it was first built from.
    ''' </summary>
    Public Sub Update(source As AxDive)
        _refName = source.DiveNumberPrefix & SecuredStrings.Items.Separator() & StringUtilities.DoubleTS(source.DiveNumber, 0)
        _refText1 = StringUtilities.DoubleTS(source.Outline.FirstLevel.Depth, 1) & SecuredStrings.Items.Separator() & source.Outline.DecoTableManager.FamilyDetail.DepthUnitStr
        _refText2 = StringUtilities.TimeDoubleTS(source.Outline.TotalBottomTime)
        _refTimeStamp = source.RefTimeStamp
        ' Notifications are raised only after all four fields are set, so a handler that reads the
        ' other properties sees consistent values. ID never raises a notification.
        Me.NotifyPropertyChanged(SecuredStrings.Items.RefNameKey())
        Me.NotifyPropertyChanged(SecuredStrings.Items.RefText1Key())
        Me.NotifyPropertyChanged(SecuredStrings.Items.RefText2Key())
        Me.NotifyPropertyChanged(SecuredStrings.Items.RefTimeStampKey())
    End Sub

#End Region

#Region " Xml "

    ''' <summary>
    ''' This is cleared at the start of every load and set only when the node is Nothing. Missing
    ''' child elements do not set it.
    ''' </summary>
    Protected _XmlLoadingFailed As Boolean
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements ISavableXml.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property

    Public Function CreateXmlNode(xmlDoc As System.Xml.XmlDocument, nodename As String) As System.Xml.XmlElement Implements DataStorageLibrary.ISavableXml.CreateXmlNode
        Dim node As System.Xml.XmlElement = xmlDoc.CreateElement(nodename)
        XmlUtilities.AppendChild(xmlDoc, node, Me.ID, SecuredStrings.Items.IdKey())
        XmlUtilities.AppendChild(xmlDoc, node, Me.RefName, SecuredStrings.Items.RefNameKey())
        XmlUtilities.AppendChild(xmlDoc, node, Me.RefText1, SecuredStrings.Items.RefText1Key())
        XmlUtilities.AppendChild(xmlDoc, node, Me.RefText2, SecuredStrings.Items.RefText2Key())
        XmlUtilities.AppendChild(xmlDoc, node, Me.RefTimeStamp, SecuredStrings.Items.RefTimeStampKey())
        Return node
    End Function

    Protected Sub LoadFromXmlNode(node As System.Xml.XmlNode) Implements DataStorageLibrary.IXmlObject.LoadFromXmlNode
        Me._XmlLoadingFailed = False
        If node Is Nothing Then
            Me._XmlLoadingFailed = True
            Return
        End If
        Me.ID = XmlUtilities.LoadElement_String(node, SecuredStrings.Items.IdKey(), Nothing)
        Me._refName = XmlUtilities.LoadElement_String(node, SecuredStrings.Items.RefNameKey(), Nothing)
        Me._refText1 = XmlUtilities.LoadElement_String(node, SecuredStrings.Items.RefText1Key(), Nothing)
        Me._refText2 = XmlUtilities.LoadElement_String(node, SecuredStrings.Items.RefText2Key(), Nothing)
        ' Strings default to Nothing and the timestamp defaults to DateTime.MinValue, so callers
        ' cannot tell a missing element from a stored value.
        Me._refTimeStamp = XmlUtilities.LoadElement_Date(node, SecuredStrings.Items.RefTimeStampKey(), DateTime.MinValue)
    End Sub

#End Region

End Class
