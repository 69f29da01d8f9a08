''' <summary>
''' This class declares no members.
''' </summary>
Public Class DiveMenu_View


End Class
