Partial Public Class DiveDataUC_Time_View

End Class
