' Code-behind class for this view; it declares no members here.
Imports System.Windows.Controls


Public Class DiveUC_Alarms_View

End Class
