''' <summary>
''' Stores DataPlot items in one XML file per folder, named by SqlStrings.DataPlotFilename, on top
''' of DataStorageLibrary.XmlFile. Results from the base are cast back to DataPlot. CreateNode and
''' GetNodeItem turn a DataPlot into its XML element and back.
''' </summary>
Public Class XmlFile_DataPlots
  Inherits DataStorageLibrary.XmlFile
  Implements IData_DataPlots

  Protected Overrides Property MainNode As String

  Protected Overrides Property SubNodes As String

  Protected Overrides Property NodeName As String

#Region "Constructors"
  Public Sub New(folderpath As String)
    MyBase.New(folderpath, SqlStrings.DataPlotFilename)

    ' The root node name reuses the file name constant.
    MainNode = SqlStrings.DataPlotFilename
    SubNodes = SqlStrings.DataplotsSubNodeName
    NodeName = SqlStrings.DataplotsItemName
  End Sub
#End Region

#Region "Methods"
  Friend Function GetAll() As System.Collections.Generic.List(Of DataPlot) Implements IData_DataPlots.GetAll
    ' 0 to 2147483647 (Int32.MaxValue as UInteger) asks for the whole range. This matches the
    ' &H7FFFFFFF default in XmlFile_AxDivesQuickRef.GetObjects.
    Dim itemList As List(Of DataStorageLibrary.ISavableXml) = MyBase.GetItems(0UI, 2147483647UI)
    Dim retCap As New List(Of DataPlot)

    If itemList IsNot Nothing Then
      For Each item As DataStorageLibrary.ISavableXml In itemList
        retCap.Add(DirectCast(item, DataPlot))
      Next
    End If

    Return retCap
  End Function

  Friend Function Add(item As DataPlot) As Boolean Implements IData_DataPlots.Add
    ' Always passes True for updateifexists, so callers cannot ask for add-only behaviour.
    Return MyBase.AddItem(item, True)
  End Function

  Friend Function Update(item As DataPlot) As Boolean Implements IData_DataPlots.Update
    Return MyBase.UpdateItem(item)
  End Function

  Friend Function Delete(item As DataPlot) As Boolean Implements IData_DataPlots.Delete
    Return MyBase.DeleteItem(item)
  End Function

  Protected Overrides Function CreateNode(xmlDoc As Xml.XmlDocument, item As DataStorageLibrary.ISavableXml) As Xml.XmlElement
    Return DirectCast(item, DataPlot).CreateXmlNode(xmlDoc, NodeName)
  End Function

  Protected Overrides Function GetNodeItem(node As Xml.XmlNode) As DataStorageLibrary.ISavableXml

    If node Is Nothing Then
      Return Nothing
    End If

    Dim plot As DataPlot = New DataPlot(node)

    If Not plot.XmlLoadingFailed Then
      Return plot
    End If

    Return Nothing

  End Function
#End Region

End Class
