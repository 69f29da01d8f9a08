' Contract for storing AxProject records: an ItemReference list over an index range, one by id,
' and Boolean-returning add, update and delete.
Imports DataStorageLibrary

Public Interface IData_AxProjects
    Function GetReferences(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of ItemReference)
    Function GetSingle(id As String) As AxProject
    Function Add(ap As AxProject, updateifexists As Boolean) As Boolean
    Function Update(ap As AxProject) As Boolean
    Function Delete(ap As AxProject) As Boolean
End Interface
