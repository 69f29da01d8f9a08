Imports DataStorageLibrary

''' <summary>
''' Storage contract for AxDive records, fetched singly by string id or listed as ItemReference
''' entries over an index range.
''' </summary>
Public Interface IData_AxDives
    Function GetReferences(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of ItemReference)
    Function GetSingle(id As String) As AxDive
    ''' <summary>
    ''' The updateifexists flag tells Add how to treat a dive that already exists.
    ''' </summary>
    Function Add(d As AxDive, updateifexists As Boolean) As Boolean
    Function Update(d As AxDive) As Boolean
    Function Delete(d As AxDive) As Boolean
End Interface
