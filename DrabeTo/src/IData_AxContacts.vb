' Contract for storing AxContact records: list references over an index range, fetch the first or
' one by id, add, update, delete.
Imports DataStorageLibrary

Public Interface IData_AxContacts
    ''' <summary>
    ''' The default range runs from 0 to 2147483647, which is Int32.MaxValue held as a UInteger.
    ''' </summary>
    Function GetReferences(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of ItemReference)
    Function GetFirst() As AxContact
    Function GetSingle(id As String) As AxContact
    Function Add(ct As AxContact, updateifexists As Boolean) As Boolean
    Function Update(ct As AxContact) As Boolean
    Function Delete(ct As AxContact) As Boolean
End Interface
