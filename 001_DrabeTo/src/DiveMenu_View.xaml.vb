''' <summary>
''' This class declares no members.
''' </summary>
Public Class DiveMenu_ViewDiveMenu_View


End Class
