' Contract for storing AxLocation records: an ItemReference list over an index range, one record
' by id, and Boolean-returning add, update and delete.
Imports DataStorageLibrary

Public Interface IData_AxLocations
    Function GetReferences(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of ItemReference)
    Function GetSingle(id As String) As AxLocation
    Function Add(loc As AxLocation, updateifexists As Boolean) As Boolean
    Function Update(loc As AxLocation) As Boolean
    Function Delete(loc As AxLocation) As Boolean
End Interface
