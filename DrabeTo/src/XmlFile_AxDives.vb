''' <summary>
''' Keeps AxDive items as XML nodes in one file, built on the base XmlFile class, and offers typed
''' listing, lookup, add, update and delete. Each Friend method forwards to a base method and
''' returns its result, cast to AxDive where needed. The private *_Data functions that carry
''' Implements clauses call those Friend methods, so interface callers and internal callers share
''' one path. CreateNode and GetNodeItem override the base to turn an AxDive into an element and an
''' element back into an AxDive, both using the NodeName set in the constructor.
''' </summary>
Public Class XmlFile_AxDives
    Inherits DataStorageLibrary.XmlFile
    Implements IData_AxDives

    Protected Overrides Property MainNode As String
    Protected Overrides Property SubNodes As String
    Protected Overrides Property NodeName As String

    ''' <summary>
    ''' Node names are assigned after the base constructor, so they are still empty while it runs.
    ''' </summary>
    Sub New(ByVal folderpath As String, ByVal filename As String)
        MyBase.New(folderpath, filename)
        Me.MainNode = DataFiles.AxDives_MainNode
        Me.SubNodes = DataFiles.AxDives_SubNodes
        Me.NodeName = DataFiles.AxDives_NodeName
    End Sub


    ''' <summary>
    ''' Returns an empty list, not Nothing, when the base returns no items. The default upper limit
    ''' of Int32.MaxValue leaves the range open.
    ''' </summary>
    Friend Overloads Function GetDives(Optional limitFrom As UInt32 = 0, Optional limitTo As UInt32 = Int32.MaxValue) As List(Of AxDive)
        Dim intList As List(Of DataStorageLibrary.ISavableXml) = MyBase.GetItems(limitFrom, limitTo)
        Dim res As New List(Of AxDive)
        If intList IsNot Nothing Then
            ' Items keep the order the base returns them in; the limits are passed through
            ' unchanged.
            For Each isx As DataStorageLibrary.ISavableXml In intList
                ' DirectCast throws if the base returns an item that is not an AxDive.
                res.Add(DirectCast(isx, AxDive))
            Next
        End If
        Return res
    End Function
    Private Function GetDives_Data(limitfrom As UInteger, limitTo As UInteger) As List(Of AxDive)
        Return Me.GetDives(limitfrom, limitTo)
    End Function

    ''' <summary>
    ''' Unlike GetDives, the base result is returned as it is, so a Nothing from the base reaches
    ''' the caller.
    ''' </summary>
    Friend Overloads Function GetReferences(Optional limitFrom As UInt32 = 0, Optional limitTo As UInt32 = Int32.MaxValue) As List(Of DataStorageLibrary.ItemReference)
        Return MyBase.GetItemReferences(limitFrom, limitTo)
    End Function
    Private Function GetReferences_Data(Optional limitFrom As UInteger = 0, Optional limitTo As UInteger = Int32.MaxValue) As List(Of DataStorageLibrary.ItemReference) Implements IData_AxDives.GetReferences
        Return Me.GetReferences(limitFrom, limitTo)
    End Function

    Friend Overloads Function GetSingle(uid As String) As AxDive
        ' DirectCast passes Nothing through as Nothing, so a uid the base cannot find yields
        ' Nothing when the base returns Nothing; an item of another type throws
        ' InvalidCastException.
        Return DirectCast(MyBase.GetSingleItem(uid), AxDive)
    End Function
    Private Function GetSingle_Data(uid As String) As AxDive Implements IData_AxDives.GetSingle
        Return Me.GetSingle(uid)
    End Function

    Friend Overloads Function Add(ByVal item As AxDive, updateifexists As Boolean) As Boolean
        ' updateifexists goes to the base unchanged, and the Boolean result is the base's.
        Return MyBase.AddItem(item, updateifexists)
    End Function
    Private Function Add_Data(item As AxDive, updateifexists As Boolean) As Boolean Implements IData_AxDives.Add
        Return Me.Add(item, updateifexists)
    End Function

    Friend Overloads Function Update(ByVal item As AxDive) As Boolean
        Return MyBase.UpdateItem(item)
    End Function
    Private Function Update_Data(item As AxDive) As Boolean Implements IData_AxDives.Update
        Return Me.Update(item)
    End Function

    Friend Overloads Function Delete(ByVal item As AxDive) As Boolean
        Return MyBase.DeleteItem(item)
    End Function
    Private Function Delete_Data(item As AxDive) As Boolean Implements IData_AxDives.Delete
        Return Me.Delete(item)
    End Function


    Protected Overrides Function CreateNode(xmlDoc As System.Xml.XmlDocument, item As DataStorageLibrary.ISavableXml) As System.Xml.XmlElement
        ' Any ISavableXml that is not an AxDive makes DirectCast throw InvalidCastException.
        Return DirectCast(item, AxDive).CreateXmlNode(xmlDoc, Me.NodeName)
    End Function



    ''' <summary>
    ''' A node that fails to load yields Nothing instead of a half-filled dive.
    ''' </summary>
    Protected Overrides Function GetNodeItem(node As System.Xml.XmlNode) As DataStorageLibrary.ISavableXml
        If node Is Nothing Then
            Return Nothing
        Else
            Dim openitem As New AxDive(node)
            ' XmlLoadingFailed is checked right after construction, so a dive whose node did not
            ' load is dropped.
            If openitem.XmlLoadingFailed Then
                Return Nothing
            Else
                Return openitem
            End If
        End If
    End Function

End Class
