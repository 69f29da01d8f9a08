' Contract for storing AxEmployee records: an ItemReference list over an index range, one record
' by id, and Boolean-returning add, update and delete.
Imports DataStorageLibrary

Public Interface IData_AxEmployees
    Function GetReferences(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of ItemReference)
    Function GetSingle(id As String) As AxEmployee
    Function Add(emp As AxEmployee, updateifexists As Boolean) As Boolean
    Function Update(emp As AxEmployee) As Boolean
    Function Delete(emp As AxEmployee) As Boolean
End Interface
