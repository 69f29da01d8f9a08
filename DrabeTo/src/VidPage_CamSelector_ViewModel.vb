' Lists the devices from My.VideoDevices sorted by name and keeps one of them selected. The
' selected device's serial number is stored in My.DaltanorBase.SingleSerial, so the same camera is
' chosen again after the device list changes. Every selection goes through SelectDevice, which
' unincorporates the previous view model before incorporating the next one. The constructor
' subscribes to My.VideoDevicesChanged, whose events rebuild the list through UpdatePage.
' ClosePage releases the selection and unsubscribes.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports VideoLibrary

Public Class VidPage_CamSelector_ViewModel
    Inherits AxPageVM


#Region "Properties and Commands"
    ''' <summary>
    ''' Set to False while VideoModuleReset is awaiting, so repeated reset requests during a restart
    ''' are ignored.
    ''' </summary>
    Public ReadOnly Property CanRefreshDevices As Boolean
        Get
            Return _CanRefreshDevices
        End Get
    End Property
    Private _CanRefreshDevices As Boolean = True

    Public Overrides ReadOnly Property PageName As String
        Get
            Return _PageName
        End Get
    End Property
    Private _PageName As String

    Public ReadOnly Property SelectedDevice As Camera_ViewModel
        Get
            Return _SelectedDevice
        End Get
    End Property
    Private _SelectedDevice As Camera_ViewModel

    Public ReadOnly Property DisplayedDevices As ObservableCollection(Of Camera_ViewModel)
        Get
            Return Me._DisplayedDevices
        End Get
    End Property
    Private _DisplayedDevices As New ObservableCollection(Of Camera_ViewModel)

    Public ReadOnly Property SelectDeviceCommand As ICommand
    Public ReadOnly Property RebootSelectedCommand As ICommand
    Public ReadOnly Property ResetVideoModuleCommand As ICommand
#End Region


#Region "Constructor and Functions"
    Public Sub New(ByVal menu As AxMenuVM)
        MyBase.New(menu)

        ' The command parameter is the device to select; it is accepted only if it is a non-null
        ' Camera_ViewModel.
        Me._SelectDeviceCommand = New ConditionalCommand(AddressOf Me.SelectDevice, AddressOf Me.IsSelectDeviceAllowed)
        Me._RebootSelectedCommand = New SimpleCommand(AddressOf Me.Reboot)
        Me._ResetVideoModuleCommand = New SimpleCommand(AddressOf Me.VideoModuleReset)

        Me._PageName = My.DaltanorBase.Strings.Video_SingleView_Pagename
        AddHandler My.VideoDevicesChanged, AddressOf Me.MyPropertyChanged
    End Sub

    Private Function IsSelectDeviceAllowed(ByVal device As Object) As Boolean
        If device IsNot Nothing AndAlso TypeOf device Is Camera_ViewModel Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Nothing clears the selection without changing the stored serial. Selecting the same object
    ''' again unincorporates it and then incorporates it again.
    ''' </summary>
    Private Sub SelectDevice(ByVal obj As Camera_ViewModel)
        If Me.SelectedDevice IsNot Nothing Then Me.SelectedDevice.Unincorporate()
        Me._SelectedDevice = obj
        If Me.SelectedDevice IsNot Nothing Then
            Me.SelectedDevice.Incorporate()
            My.DaltanorBase.SingleSerial = Me.SelectedDevice.Camera.SerialNumber
        End If
        NotifyPropertyChanged(NameOf(Me.SelectedDevice))
    End Sub

    Private Async Sub Reboot()
        If Me.SelectedDevice IsNot Nothing Then
            ' Does nothing when no device is selected.
            Await Me.SelectedDevice.Camera.RebootAsync()
        End If
    End Sub

    Private Async Sub VideoModuleReset()
        If Me.CanRefreshDevices Then
            Me._CanRefreshDevices = False
            ' The module is closed completely before it is started again.
            Await VideoModule.VM_Close_Async()
            Await VideoModule.VM_Start_Async()
            Me._CanRefreshDevices = True
        End If
    End Sub


    Private Sub MyPropertyChanged(sender As Object, e As System.EventArgs)
        Me.UpdatePage()
    End Sub

    Friend Overrides Sub UpdatePage()
        If Me.SelectedDevice IsNot Nothing Then
            ' The old view model is released before the list is replaced, so no stale device stays
            ' incorporated.
            Me.SelectedDevice.Unincorporate()
            Me._SelectedDevice = Nothing
            NotifyPropertyChanged(NameOf(Me.SelectedDevice))
        End If

        'Ordne alle Geräte, sodass Sie alphabetisch sortiert werden.
        Me._DisplayedDevices = New ObservableCollection(Of Camera_ViewModel)(From cam In My.VideoDevices Order By cam.Name)
        NotifyPropertyChanged(NameOf(Me.DisplayedDevices))

        'Wähle das zuletzt ausgewählte Gerät erneut, falls noch angeschlossen, aus.
        For Each vm As Camera_ViewModel In Me.DisplayedDevices
            ' Clears the IsSelected flag on each device. If several devices share the stored
            ' serial, each match is selected in turn and the last one stays selected.
            vm.IsSelected = False
            If My.DaltanorBase.SingleSerial = vm.Camera.SerialNumber Then SelectDevice(vm)
        Next
        ' Falls back to the first device by name. For example, with A (serial 1) and B (serial 2)
        ' and no serial stored, A is selected and serial 1 is stored.
        If Me.SelectedDevice Is Nothing And Me.DisplayedDevices.Count > 0 Then
            SelectDevice(Me.DisplayedDevices(0))
        End If
    End Sub

    ''' <summary>
    ''' The keepalive flag is not used. Clearing the collection empties any view bound to it.
    ''' </summary>
    Friend Overrides Sub ClosePage(Optional keepalive As Boolean = False)
        If Me.SelectedDevice IsNot Nothing Then
            Me.SelectedDevice.Unincorporate()
            Me._SelectedDevice = Nothing
        End If
        Me._DisplayedDevices.Clear()
        RemoveHandler My.VideoDevicesChanged, AddressOf MyPropertyChanged
    End Sub

#End Region


End Class
