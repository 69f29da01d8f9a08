' Provides typed XML-backed stores for employees, contacts and projects, each a thin subclass of
' XmlFile from DataStorageLibrary. Every Friend method forwards unchanged to the matching XmlFile
' method, so each IData interface maps one-to-one onto the base class. Each store overrides three
' name properties and two hooks. CreateNode turns an item into an element named by NodeName.
' GetNodeItem turns a node back into an item. The Ax item types do their own XML conversion: they
' are built from a node and write themselves through CreateXmlNode.
Imports DataStorageLibrary

Public Class XmlFile_AxEmployees
    Inherits XmlFile
    Implements IData_AxEmployees

    ''' <summary>
    ''' These three names come from shared xName constants. NodeName is also the element name that
    ''' CreateNode passes to CreateXmlNode.
    ''' </summary>
    Protected Overrides Property MainNode As String = xName.EmployeeMain
    Protected Overrides Property SubNodes As String = xName.EmployeeSub
    Protected Overrides Property NodeName As String = xName.EmployeeNode

    Sub New(ByVal folderpath As String)
        ' Hands the folder path and the employee node name to XmlFile.
        MyBase.New(folderpath, xName.EmployeeNode)
    End Sub

    ''' <summary>
    ''' The default maxcount of 2147483647 equals Int32.MaxValue. Both arguments reach
    ''' GetItemReferences as given, so a default call asks from index 0 with that count.
    ''' </summary>
    Friend Overloads Function GetReferences(ByVal Optional startatindex As UInt32 = 0, ByVal Optional maxcount As UInt32 = 2147483647UI) As List(Of ItemReference) Implements IData_AxEmployees.GetReferences
        Return MyBase.GetItemReferences(startatindex, maxcount)
    End Function
    Friend Overloads Function GetSingle(ByVal uniqueid As String) As AxEmployee Implements IData_AxEmployees.GetSingle
        Return MyBase.GetSingleItem(uniqueid)
    End Function
    Friend Overloads Function Add(ByVal newItem As AxEmployee, ByVal updateifexists As Boolean) As Boolean Implements IData_AxEmployees.Add
        Return MyBase.AddItem(newItem, updateifexists)
    End Function
    Friend Overloads Function Update(ByVal updatedItem As AxEmployee) As Boolean Implements IData_AxEmployees.Update
        Return MyBase.UpdateItem(updatedItem)
    End Function
    Friend Overloads Function Delete(ByVal itemToDelete As AxEmployee) As Boolean Implements IData_AxEmployees.Delete
        Return MyBase.DeleteItem(itemToDelete)
    End Function

    Protected Overrides Function CreateNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal item As ISavableXml) As System.Xml.XmlElement
        ' DirectCast tries no conversion, so an item that is not an AxEmployee throws
        ' InvalidCastException here.
        Return DirectCast(item, AxEmployee).CreateXmlNode(xmlDoc, NodeName)
    End Function

    Protected Overrides Function GetNodeItem(ByVal node As System.Xml.XmlNode) As ISavableXml
        ' A missing node and a node whose AxEmployee constructor set XmlLoadingFailed both yield
        ' Nothing, so the base gets one no-item result for either case.
        If node Is Nothing Then Return Nothing
        Dim item = New AxEmployee(node)
        If item.XmlLoadingFailed = False Then Return item Else Return Nothing
    End Function

End Class
Public Class XmlFile_AxContacts
    Inherits XmlFile
    Implements IData_AxContacts

    Protected Overrides Property MainNode As String = xName.ContactMain
    Protected Overrides Property SubNodes As String = xName.ContactSub
    Protected Overrides Property NodeName As String = xName.ContactNode

    Sub New(ByVal folderpath As String)
        ' Unlike the employee store, this passes the main node name, not the item node name, as
        ' the second argument.
        MyBase.New(folderpath, xName.ContactMain)
    End Sub

    Friend Overloads Function GetReferences(ByVal Optional startatindex As UInt32 = 0, ByVal Optional maxcount As UInt32 = 2147483647UI) As List(Of ItemReference) Implements IData_AxContacts.GetReferences
        Return MyBase.GetItemReferences(startatindex, maxcount)
    End Function
    ''' <summary>
    ''' Of the three stores, only the contact store exposes GetFirst, which forwards to
    ''' GetFirstItem.
    ''' </summary>
    Friend Overloads Function GetFirst() As AxContact Implements IData_AxContacts.GetFirst
        Return MyBase.GetFirstItem()
    End Function
    Friend Overloads Function GetSingle(ByVal uniqueid As String) As AxContact Implements IData_AxContacts.GetSingle
        Return MyBase.GetSingleItem(uniqueid)
    End Function
    Friend Overloads Function Add(ByVal newItem As AxContact, ByVal updateifexists As Boolean) As Boolean Implements IData_AxContacts.Add
        Return MyBase.AddItem(newItem, updateifexists)
    End Function
    Friend Overloads Function Update(ByVal updatedItem As AxContact) As Boolean Implements IData_AxContacts.Update
        Return MyBase.UpdateItem(updatedItem)
    End Function
    Friend Overloads Function Delete(ByVal itemToDelete As AxContact) As Boolean Implements IData_AxContacts.Delete
        Return MyBase.DeleteItem(itemToDelete)
    End Function

    Protected Overrides Function CreateNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal item As ISavableXml) As System.Xml.XmlElement
        ' Throws InvalidCastException for any item that is not an AxContact.
        Return DirectCast(item, AxContact).CreateXmlNode(xmlDoc, NodeName)
    End Function

    Protected Overrides Function GetNodeItem(ByVal node As System.Xml.XmlNode) As ISavableXml
        ' Returns Nothing for a null node or when AxContact reports XmlLoadingFailed.
        If node Is Nothing Then Return Nothing
        Dim item = New AxContact(node)
        If item.XmlLoadingFailed = False Then Return item Else Return Nothing
    End Function

End Class
Public Class XmlFile_AxProjects
    Inherits XmlFile
    Implements IData_AxProjects

    Protected Overrides Property MainNode As String = xName.OrgProjectMain
    Protected Overrides Property SubNodes As String = xName.OrgProjectSub
    Protected Overrides Property NodeName As String = xName.OrgProjectNode

    Sub New(ByVal folderpath As String)
        ' Like the contact store, this passes the main node name to XmlFile.
        MyBase.New(folderpath, xName.OrgProjectMain)
    End Sub

    Friend Overloads Function GetReferences(ByVal Optional startatindex As UInt32 = 0, ByVal Optional maxcount As UInt32 = 2147483647UI) As List(Of ItemReference) Implements IData_AxProjects.GetReferences
        Return MyBase.GetItemReferences(startatindex, maxcount)
    End Function
    Friend Overloads Function GetSingle(ByVal uniqueid As String) As AxProject Implements IData_AxProjects.GetSingle
        ' Returns Nothing whenever GetSingleItem does. Otherwise the result is cast to AxProject,
        ' and DirectCast throws if the stored item is another type.
        Dim item = MyBase.GetSingleItem(uniqueid)
        If item Is Nothing Then Return Nothing
        Return DirectCast(item, AxProject)
    End Function
    Friend Overloads Function Add(ByVal newItem As AxProject, ByVal updateifexists As Boolean) As Boolean Implements IData_AxProjects.Add
        Return MyBase.AddItem(newItem, updateifexists)
    End Function
    Friend Overloads Function Update(ByVal updatedItem As AxProject) As Boolean Implements IData_AxProjects.Update
        Return MyBase.UpdateItem(updatedItem)
    End Function
    Friend Overloads Function Delete(ByVal itemToDelete As AxProject) As Boolean Implements IData_AxProjects.Delete
        Return MyBase.DeleteItem(itemToDelete)
    End Function

    Protected Overrides Function CreateNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal item As ISavableXml) As System.Xml.XmlElement
        ' Throws InvalidCastException for any item that is not an AxProject.
        Return DirectCast(item, AxProject).CreateXmlNode(xmlDoc, NodeName)
    End Function

    Protected Overrides Function GetNodeItem(ByVal node As System.Xml.XmlNode) As ISavableXml
        ' Returns Nothing for a null node or when the AxProject constructor reports
        ' XmlLoadingFailed.
        If node Is Nothing Then Return Nothing
        Dim item = New AxProject(node)
        If item.XmlLoadingFailed = False Then Return item Else Return Nothing
    End Function

End Class
