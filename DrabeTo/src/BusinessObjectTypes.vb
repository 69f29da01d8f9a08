''' <summary>
''' Enumerates the kinds of business object: employee, contact and location, numbered 0 to 2.
''' </summary>
Public Enum BusinessObjectTypes
    Employee
    Contact
    Location
End Enum
