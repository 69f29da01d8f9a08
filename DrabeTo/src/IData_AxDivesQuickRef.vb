Public Interface IData_AxDivesQuickRef
    ''' <summary>
    ''' Returns whole quick-reference objects, not ItemReference entries, over the same index range.
    ''' </summary>
    Function GetObjects(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of AxDiveQuickRef)
    Function GetSingle(id As String) As AxDiveQuickRef
    Function Add(dol As AxDiveQuickRef, updateifexists As Boolean) As Boolean
    Function Update(dol As AxDiveQuickRef) As Boolean
    Function Delete(dol As AxDiveQuickRef) As Boolean
End Interface
