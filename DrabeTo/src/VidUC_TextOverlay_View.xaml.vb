' Code-behind class for this view; it declares no members here.
Imports System.Windows.Controls


Public Class VidUC_TextOverlay_View

End Class
