''' <summary>
''' Code-behind for the depthmeter sensor view; it adds no members.
''' </summary>
Public Class SensorsUC_Depthmeter_View

End Class
