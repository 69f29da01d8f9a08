Imports System.Xml
Imports DataStorageLibrary

''' <summary>
''' The description of a project that every dive logged in it carries: company, client, location,
''' the project's texts (UpdateProject) and the dive's choices, checklists and remarks
''' (UpdateDive). It is saved inside its AxProject.
''' </summary>
Public Class DiveProject
    Inherits ObservableObject
    Implements IXmlObject

#Region "Properties"
    Public Property ProjectID As String
    Public Property MyCompany As AxContact
    Public Property Client As Contact
    Public Property Location As Location
    Public Property ProjectDescription As String
    Public Property TasksDescription As String
    Public Property EmergencyResponseExercicesDescription As String

    Public Property DivingType As String
    Public Property DivingTypes As New List(Of String)
    Public Property DivingActivity As String
    Public Property DivingActivities As New List(Of String)
    Public Property DecompressionType As String
    Public Property DecompressionTypes As New List(Of String)
    Public Property ExperienceType As String
    Public Property NonConformities As Boolean
    Public Property NonConformitiesDescription As String
    Public Property Comments As String
    Public Property Checklists As Boolean
    Public Property Checklist_Name1 As String
    Public Property Checklist_Name2 As String
    Public Property Checklist_Name3 As String
    Public Property Checklist_Name4 As String
    Public Property Checklist_Name5 As String
    ''' <summary>
    ''' The ID of the employee who checked the list; the dive log looks the name up by it.
    ''' </summary>
    Public Property Checklist_CheckedBy1 As String
    Public Property Checklist_CheckedBy2 As String
    Public Property Checklist_CheckedBy3 As String
    Public Property Checklist_CheckedBy4 As String
    Public Property Checklist_CheckedBy5 As String
    Public Property Checklist_CheckedByName1 As String
    Public Property Checklist_CheckedByName2 As String
    Public Property Checklist_CheckedByName3 As String
    Public Property Checklist_CheckedByName4 As String
    Public Property Checklist_CheckedByName5 As String

    ''' <summary>
    ''' Set when the project page closes, from CheckValidProject.
    ''' </summary>
    Public Property AppValidationRequested As Boolean

    ''' <summary>
    ''' A project is complete when its company and its location are named.
    ''' </summary>
    Public ReadOnly Property CheckValidProject As Boolean
        Get
            Return MyCompany IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(MyCompany.CompanyName) AndAlso
                Location IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Location.Name)
        End Get
    End Property

    Private _XmlLoadingFailed As Boolean
    Public ReadOnly Property XmlLoadingFailed As Boolean Implements IXmlObject.XmlLoadingFailed
        Get
            Return _XmlLoadingFailed
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal id As String)
        ProjectID = id
    End Sub

    ''' <summary>
    ''' A project made while another is current: with copycurrent the whole description is taken
    ''' over, otherwise only the lists of choices.
    ''' </summary>
    Public Sub New(ByVal main As AxProject, ByVal id As String, ByVal copycurrent As Boolean)
        ProjectID = id
        Dim source As DiveProject = main.DiveProject
        DivingTypes = New List(Of String)(source.DivingTypes)
        DivingActivities = New List(Of String)(source.DivingActivities)
        DecompressionTypes = New List(Of String)(source.DecompressionTypes)
        If copycurrent Then
            UpdateProject(source)
            UpdateDive(source)
        End If
    End Sub

    Public Sub New(ByVal node As XmlNode)
        LoadFromXmlNode(node)
    End Sub
#End Region

#Region "Updates"
    ''' <summary>
    ''' Takes over company, client, location and the project's texts.
    ''' </summary>
    Public Sub UpdateProject(ByVal p As DiveProject)
        If p Is Nothing Then Return
        MyCompany = p.MyCompany
        Client = p.Client
        Location = p.Location
        ProjectDescription = p.ProjectDescription
        TasksDescription = p.TasksDescription
        EmergencyResponseExercicesDescription = p.EmergencyResponseExercicesDescription
        AppValidationRequested = p.AppValidationRequested
        NotifyPropertyChanged("")
    End Sub

    ''' <summary>
    ''' Takes over the dive's choices, checklists and remarks.
    ''' </summary>
    Public Sub UpdateDive(ByVal p As DiveProject)
        If p Is Nothing Then Return
        DivingType = p.DivingType
        DivingActivity = p.DivingActivity
        DecompressionType = p.DecompressionType
        ExperienceType = p.ExperienceType
        NonConformities = p.NonConformities
        NonConformitiesDescription = p.NonConformitiesDescription
        Comments = p.Comments
        Checklists = p.Checklists
        Checklist_Name1 = p.Checklist_Name1 : Checklist_CheckedBy1 = p.Checklist_CheckedBy1 : Checklist_CheckedByName1 = p.Checklist_CheckedByName1
        Checklist_Name2 = p.Checklist_Name2 : Checklist_CheckedBy2 = p.Checklist_CheckedBy2 : Checklist_CheckedByName2 = p.Checklist_CheckedByName2
        Checklist_Name3 = p.Checklist_Name3 : Checklist_CheckedBy3 = p.Checklist_CheckedBy3 : Checklist_CheckedByName3 = p.Checklist_CheckedByName3
        Checklist_Name4 = p.Checklist_Name4 : Checklist_CheckedBy4 = p.Checklist_CheckedBy4 : Checklist_CheckedByName4 = p.Checklist_CheckedByName4
        Checklist_Name5 = p.Checklist_Name5 : Checklist_CheckedBy5 = p.Checklist_CheckedBy5 : Checklist_CheckedByName5 = p.Checklist_CheckedByName5
        NotifyPropertyChanged("")
    End Sub
#End Region

#Region "Xml"
    ''' <summary>
    ''' Every text is written under its property name; company, client and location as nested
    ''' elements, the lists of choices as one element each with an Item per choice.
    ''' </summary>
    Public Function CreateXmlNode(ByVal xmlDoc As XmlDocument, ByVal nodename As String) As XmlElement Implements IXmlObject.CreateXmlNode
        Dim nde As XmlElement = xmlDoc.CreateElement(nodename)
        For Each p In TextProperties()
            AppendChild(xmlDoc, nde, p.GetValue(Me), p.Name)
        Next
        If MyCompany IsNot Nothing Then nde.AppendChild(MyCompany.CreateXmlNode(xmlDoc, NameOf(MyCompany)))
        If Client IsNot Nothing Then nde.AppendChild(Client.CreateXmlNode(xmlDoc, NameOf(Client)))
        If Location IsNot Nothing Then nde.AppendChild(Location.CreateXmlNode(xmlDoc, NameOf(Location)))
        AppendList(xmlDoc, nde, DivingTypes, NameOf(DivingTypes))
        AppendList(xmlDoc, nde, DivingActivities, NameOf(DivingActivities))
        AppendList(xmlDoc, nde, DecompressionTypes, NameOf(DecompressionTypes))
        Return nde
    End Function

    ''' <summary>
    ''' A Nothing node or a missing ProjectID counts as a failure.
    ''' </summary>
    Protected Sub LoadFromXmlNode(ByVal node As XmlNode) Implements IXmlObject.LoadFromXmlNode
        _XmlLoadingFailed = False
        If node Is Nothing Then _XmlLoadingFailed = True : Exit Sub
        For Each p In TextProperties()
            If p.PropertyType Is GetType(Boolean) Then
                p.SetValue(Me, LoadElement_Boolean(node, p.Name, False))
            Else
                p.SetValue(Me, LoadElement_String(node, p.Name))
            End If
        Next
        Dim n As XmlNode = node.SelectSingleNode(NameOf(MyCompany))
        If n IsNot Nothing Then MyCompany = New AxContact(n)
        n = node.SelectSingleNode(NameOf(Client))
        If n IsNot Nothing Then Client = New Contact(n)
        n = node.SelectSingleNode(NameOf(Location))
        If n IsNot Nothing Then Location = New Location(n)
        DivingTypes = LoadList(node, NameOf(DivingTypes))
        DivingActivities = LoadList(node, NameOf(DivingActivities))
        DecompressionTypes = LoadList(node, NameOf(DecompressionTypes))
        If ProjectID = Nothing Then _XmlLoadingFailed = True
    End Sub

    Private Shared Function TextProperties() As IEnumerable(Of Reflection.PropertyInfo)
        Return GetType(DiveProject).GetProperties().Where(Function(p) p.CanWrite AndAlso (p.PropertyType Is GetType(String) OrElse p.PropertyType Is GetType(Boolean)))
    End Function

    Private Shared Sub AppendList(ByVal xmlDoc As XmlDocument, ByVal parent As XmlElement, ByVal items As List(Of String), ByVal name As String)
        Dim nde As XmlElement = xmlDoc.CreateElement(name)
        For Each item In items
            AppendChild(xmlDoc, nde, item, "Item")
        Next
        parent.AppendChild(nde)
    End Sub

    Private Shared Function LoadList(ByVal node As XmlNode, ByVal name As String) As List(Of String)
        Dim res As New List(Of String)
        Dim nde As XmlNode = node.SelectSingleNode(name)
        If nde IsNot Nothing Then
            For Each item As XmlNode In nde.ChildNodes
                res.Add(item.InnerText)
            Next
        End If
        Return res
    End Function
#End Region

End Class
