' Texts of the main menu page and the generic menu, read by short accessors from the hidden table (aaa.ado).

Public Module aRes
    Public ReadOnly Property Word_Reports As String
        Get
            Return aaa.ado.Text5003()
        End Get
    End Property
    Public ReadOnly Property Word_ExternalVideoPlayerApp As String
        Get
            Return aaa.ado.Text5004()
        End Get
    End Property
    Public ReadOnly Property Word_FullScreen As String
        Get
            Return aaa.ado.Text5005()
        End Get
    End Property
End Module
