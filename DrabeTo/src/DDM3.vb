''' <summary>
''' Hands work from sensor threads to the UI thread. The UI sets Invoke when it opens the live
''' data charts; while it is Nothing the work runs on the calling thread.
''' </summary>
Public Module DDM3

    Public Invoke As Action(Of Action)

End Module
