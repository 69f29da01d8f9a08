Imports Transitionals
Imports Transitionals.Controls
Imports Transitionals.Transitions
Imports WK.Libraries.HotkeyListenerNS


Partial Class MainFrame
End Class
