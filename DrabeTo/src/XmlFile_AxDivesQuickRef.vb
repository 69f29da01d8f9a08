''' <summary>
''' Typed wrapper around DataStorageLibrary.XmlFile for AxDiveQuickRef entries, held in the file
''' given by folder and filename. Its node names come from the DivesByEmp constants in SqlStrings,
''' set in the constructor. The public methods hand straight off to the base item methods and cast
''' the ISavableXml results back to AxDiveQuickRef. CreateNode and GetNodeItem supply the per-item
''' conversion between an AxDiveQuickRef and its XML element in both directions.
''' </summary>
Public Class XmlFile_AxDivesQuickRef
  Inherits DataStorageLibrary.XmlFile
  Implements IData_AxDivesQuickRef

  Protected Overrides Property MainNode As String

  Protected Overrides Property SubNodes As String

  Protected Overrides Property NodeName As String

#Region "Constructors"
  Public Sub New(folderpath As String, filename As String)
    MyBase.New(folderpath, filename)

    MainNode = SqlStrings.DivesByEmpInitialNode
    SubNodes = SqlStrings.DivesByEmpSubNode
    NodeName = SqlStrings.DivesByEmpNodeName
  End Sub
#End Region

#Region "Methods"
  ''' <summary>
  ''' A Nothing list from the base gives an empty list. startindex and stopindex are passed on
  ''' unchanged.
  ''' </summary>
  Friend Function GetObjects(Optional startindex As UInt32 = 0, Optional stopindex As UInt32 = &H7FFFFFFF) As System.Collections.Generic.List(Of AxDiveQuickRef) Implements IData_AxDivesQuickRef.GetObjects

    Dim itemList As List(Of DataStorageLibrary.ISavableXml) = MyBase.GetItems(startindex, stopindex)
    Dim retCap As New List(Of AxDiveQuickRef)

    If itemList IsNot Nothing Then
      For Each item As DataStorageLibrary.ISavableXml In itemList
        retCap.Add(DirectCast(item, AxDiveQuickRef))
      Next
    End If

    Return retCap

  End Function

  Friend Function GetSingle(id As String) As AxDiveQuickRef Implements IData_AxDivesQuickRef.GetSingle
    Return DirectCast(MyBase.GetSingleItem(id), AxDiveQuickRef)
  End Function

  Friend Function Add(qr As AxDiveQuickRef, updateifexists As Boolean) As Boolean Implements IData_AxDivesQuickRef.Add
    Return MyBase.AddItem(qr, updateifexists)
  End Function

  Friend Function Update(item As AxDiveQuickRef) As Boolean Implements IData_AxDivesQuickRef.Update
    Return MyBase.UpdateItem(item)
  End Function

  Friend Function Delete(item As AxDiveQuickRef) As Boolean Implements IData_AxDivesQuickRef.Delete
    Return MyBase.DeleteItem(item)
  End Function

  Protected Overrides Function CreateNode(xmlDoc As Xml.XmlDocument, item As DataStorageLibrary.ISavableXml) As Xml.XmlElement
    Return DirectCast(item, AxDiveQuickRef).CreateXmlNode(xmlDoc, NodeName)
  End Function

  ''' <summary>
  ''' A missing node, or one whose loading failed, gives Nothing, so a malformed entry is never
  ''' returned half-loaded.
  ''' </summary>
  Protected Overrides Function GetNodeItem(node As Xml.XmlNode) As DataStorageLibrary.ISavableXml

    If node Is Nothing Then
      Return Nothing
    End If

    Dim quickref As New AxDiveQuickRef(node)

    If Not quickref.XmlLoadingFailed Then
      Return quickref
    End If

    Return Nothing

  End Function
#End Region

End Class
