' Code-behind class for this view; it declares no members here.
Imports System.Windows.Controls


Public Class StatsUC_View2

End Class
