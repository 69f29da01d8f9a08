''' <summary>
''' Contract for storing AxDiveQuickRef objects, returned whole over an index range defaulting to 0
''' through 2147483647, or singly by id, with add, update and delete.
''' </summary>
Public Interface IData_AxDivesQuickRef
    Function GetObjects(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of AxDiveQuickRef)
    Function GetSingle(id As String) As AxDiveQuickRef
    Function Add(qr As AxDiveQuickRef, updateifexists As Boolean) As Boolean
    Function Update(qr As AxDiveQuickRef) As Boolean
    Function Delete(qr As AxDiveQuickRef) As Boolean
End Interface
