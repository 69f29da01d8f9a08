Imports System.Security.Principal

Namespace VideoLibrary
''' <summary>
''' The cameras of the program and the settings the camera drivers share. The program registers
''' the driver factory (VM_OnvifFactory), the window that receives device messages (VM_Handle) and
''' the camera addresses (VM_Addresses) before VM_Start_Async.
''' </summary>
Public Module VideoModule
    Private ReadOnly _cameras As New List(Of Camera)

    Public Event VM_CamerasChanged As EventHandler

    Public ReadOnly Property VM_Cameras As IEnumerable(Of Camera)
        Get
            SyncLock _cameras
                Return _cameras.ToList()
            End SyncLock
        End Get
    End Property

    Public Property VM_Addresses As New List(Of String)
    Public Property VM_OnvifFactory As Func(Of IntPtr, String, IVideoDevice)
    Public Property VM_Handle As IntPtr
    Public Property VM_DateFormat As String = String.Empty
    Public Property VM_TimeFormat As String = String.Empty
    Public Property VM_Renderer As VideoRenderer = VideoRenderer.EVR
    Public Property VM_Decoder As VideoDecoder = VideoDecoder.Default

    Public ReadOnly Property VM_IsAdmin As Boolean
        Get
            Try
                Return New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Opens a camera for each address not open yet, after waiting delay milliseconds.
    ''' </summary>
    Public Async Function VM_Start_Async(Optional delay As Integer = 0) As Task
        If delay > 0 Then Await Task.Delay(delay)
        For Each address As String In VM_Addresses.ToList()
            Await VM_AddCamera_Async(address)
        Next
    End Function

    ''' <summary>
    ''' Closes every camera and empties the list.
    ''' </summary>
    Public Async Function VM_Close_Async() As Task
        Dim cams As List(Of Camera)
        SyncLock _cameras
            cams = _cameras.ToList()
            _cameras.Clear()
        End SyncLock
        Await Task.Run(Sub() cams.ForEach(Sub(c) c.Close()))
        RaiseEvent VM_CamerasChanged(Nothing, EventArgs.Empty)
    End Function

    ''' <summary>
    ''' Opens the camera at address and adds it to the list; an address already open gives its camera.
    ''' Nothing when the address is empty, no driver factory is registered or the camera cannot be opened.
    ''' </summary>
    Public Async Function VM_AddCamera_Async(address As String) As Task(Of Camera)
        If String.IsNullOrWhiteSpace(address) OrElse VM_OnvifFactory Is Nothing Then Return Nothing
        Dim cam As Camera = VM_Cameras.FirstOrDefault(Function(c) c.SerialNumber = address)
        If cam IsNot Nothing Then Return cam

        ' The driver is created on the calling thread, which owns the message window. A camera
        ' that cannot be reached or opened is left out.
        Try
            cam = New Camera(VM_OnvifFactory(VM_Handle, address), address)
            Await Task.Run(Sub() cam.Initialize())
        Catch ex As Exception
            Return Nothing
        End Try
        SyncLock _cameras
            _cameras.Add(cam)
        End SyncLock
        If Not VM_Addresses.Contains(address) Then VM_Addresses.Add(address)
        RaiseEvent VM_CamerasChanged(Nothing, EventArgs.Empty)
        Return cam
    End Function

    ''' <summary>
    ''' Closes the camera and takes it and its address out of the module.
    ''' </summary>
    Public Async Function VM_RemoveCamera_Async(cam As Camera) As Task
        SyncLock _cameras
            If Not _cameras.Remove(cam) Then Return
        End SyncLock
        VM_Addresses.Remove(cam.SerialNumber)
        Await Task.Run(Sub() cam.Close())
        RaiseEvent VM_CamerasChanged(Nothing, EventArgs.Empty)
    End Function
End Module
End Namespace
