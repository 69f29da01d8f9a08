Namespace Global.A
''' <summary>
''' The pages of the local stream server's control (i) and info (j) routes, held in the hidden table.
''' </summary>
Friend Module B
    Friend Function i() As String
        Return aaa.ado.Text6036()
    End Function

    Friend Function j() As String
        Return aaa.ado.Text6037()
    End Function
End Module
End Namespace
