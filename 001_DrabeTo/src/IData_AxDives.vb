Imports DataStorageLibrary

Public Interface IData_AxDives
    ''' <summary>
    ''' Only references are read here; no single read or write is part of this contract.
    ''' </summary>
    Function GetReferences(Optional startindex As UInteger = 0, Optional stopindex As UInteger = 2147483647UI) As List(Of ItemReference)
End Interface
