Namespace VideoLibrary
''' <summary>
''' Online streaming of the module's cameras.
''' </summary>
Public Module StreamControl
    Public ReadOnly Property IsStreaming As Boolean
        Get
            Return VM_Cameras.Any(Function(c) c.IsStreamingOnline)
        End Get
    End Property

    ''' <summary>
    ''' Starts streaming the camera at index in VM_Cameras, or every camera when index is -1.
    ''' </summary>
    Public Sub Start_Stream(index As Integer)
        Dim cams As List(Of Camera) = VM_Cameras.ToList()
        For i As Integer = 0 To cams.Count - 1
            If index = -1 OrElse index = i Then cams(i).StartStreamOnline()
        Next
    End Sub

    Public Sub Stop_Stream()
        For Each cam As Camera In VM_Cameras
            cam.StopStreamOnline()
        Next
    End Sub
End Module
End Namespace
