' Code-behind class for the camera selector view, with no logic of its own.
Imports System.Windows.Media.Animation

Public Class VidPage_CamSelector_View

End Class
