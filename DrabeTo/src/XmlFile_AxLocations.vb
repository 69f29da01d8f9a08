Imports DataStorageLibrary

''' <summary>
''' Keeps AxLocation items as XML nodes in a file under the given folder, built on the base XmlFile
''' class. Friend methods forward reads and writes to the base; the private *_Data functions
''' implement IData_AxLocations by calling them. CreateNode and GetNodeItem override the base to
''' convert between AxLocation and XML elements using the NodeName set in the constructor.
''' </summary>
Public Class XmlFile_AxLocations
    Inherits XmlFile
    Implements IData_AxLocations

    Protected Overrides Property MainNode As String
    Protected Overrides Property SubNodes As String
    Protected Overrides Property NodeName As String

    ''' <summary>
    ''' The file name comes from DataFiles, so every instance for a folder uses the same locations
    ''' file.
    ''' </summary>
    Sub New(ByVal folderpath As String)
        MyBase.New(folderpath, DataFiles.AxLocations_File)
        ' Node names are assigned only after the base constructor has run, so they are still empty
        ' while it runs.
        Me.MainNode = DataFiles.AxLocations_File
        Me.SubNodes = DataFiles.AxLocations_MainNode
        Me.NodeName = DataFiles.AxLocations_NodeName
    End Sub

    ''' <summary>
    ''' The default upper limit of Int32.MaxValue leaves the range open.
    ''' </summary>
    Friend Overloads Function GetReferences(Optional limitFrom As UInt32 = 0, Optional limitTo As UInt32 = Int32.MaxValue) As List(Of ItemReference)
        ' The limits go to the base unchanged, and a Nothing result is returned as it is.
        Return MyBase.GetItemReferences(limitFrom, limitTo)
    End Function
    Private Function GetReferences_Data(Optional limitFrom As UInteger = 0, Optional limitTo As UInteger = Int32.MaxValue) As List(Of ItemReference) Implements IData_AxLocations.GetReferences
        Return Me.GetReferences(limitFrom, limitTo)
    End Function

    Friend Overloads Function GetSingle(uid As String) As AxLocation
        ' The base item is converted to AxLocation implicitly; an item of another type makes the
        ' conversion throw.
        Return MyBase.GetSingleItem(uid)
    End Function
    Private Function GetSingle_Data(uid As String) As AxLocation Implements IData_AxLocations.GetSingle

        Return Me.GetSingle(uid)
    End Function

    Friend Overloads Function Add(ByVal item As AxLocation, updateifexists As Boolean) As Boolean
        ' updateifexists goes to the base unchanged, and the Boolean result is the base's.
        Return MyBase.AddItem(item, updateifexists)
    End Function
    Private Function Add_Data(item As AxLocation, updateifexists As Boolean) As Boolean Implements IData_AxLocations.Add
        Return Me.Add(item, updateifexists)
    End Function

    Friend Overloads Function Update(ByVal item As AxLocation) As Boolean
        Return MyBase.UpdateItem(item)
    End Function
    Private Function Update_Data(item As AxLocation) As Boolean Implements IData_AxLocations.Update
        Return Me.Update(item)
    End Function

    Friend Overloads Function Delete(ByVal item As AxLocation) As Boolean
        Return MyBase.DeleteItem(item)
    End Function
    Private Function Delete_Data(item As AxLocation) As Boolean Implements IData_AxLocations.Delete
        Return Me.Delete(item)
    End Function


    Protected Overrides Function CreateNode(xmlDoc As System.Xml.XmlDocument, item As ISavableXml) As System.Xml.XmlElement
        ' Any ISavableXml that is not an AxLocation makes DirectCast throw InvalidCastException.
        Return DirectCast(item, AxLocation).CreateXmlNode(xmlDoc, Me.NodeName)
    End Function


    ''' <summary>
    ''' A node that fails to load yields Nothing instead of a half-filled location.
    ''' </summary>
    Protected Overrides Function GetNodeItem(node As System.Xml.XmlNode) As ISavableXml
        If node Is Nothing Then
            Return Nothing
        Else
            Dim openitem As New AxLocation(node)
            ' XmlLoadingFailed is checked right after construction, so a location whose node did
            ' not load is dropped.
            If openitem.XmlLoadingFailed Then
                Return Nothing
            Else
                Return openitem
            End If
        End If
    End Function

End Class
