' Manages a page that lets the user place cameras into four numbered video slots, keeps the
' remaining cameras in a name-sorted list of unassigned devices, and tracks one camera as the
' current selection. Slot contents and the selection are stored as serial numbers in aDB
' (MultiSerial1 to MultiSerial4 and SingleSerial). UpdatePage rebuilds the slots, the unassigned
' list and the selection from those serials, so the dialog-based Assign routines write aDB first
' and then call UpdatePage. The SelectVideo and SetAsAvailable routines instead edit the slots
' directly and keep aDB in step. The SelectVideoNEnabled properties gate the slot commands and are
' re-announced whenever the selection or a slot changes. UpdatePage subscribes to
' CameraListChanged so a changed camera list triggers a rebuild, and ClosePage tears the same
' state down and unsubscribes.
Imports VideoLibrary

Public Class VidPage_SingleDisplay_ViewModel : Inherits AxPageVM
#Region "Properties"

    ''' <summary>
    ''' Placeholder entry built with no underlying device; it is always the first item offered in
    ''' the Assign dialogs, and the Assign routines recognise it by reference to mean "leave this
    ''' slot empty".
    ''' </summary>
    Private ReadOnly _emptyCamera As Camera_ViewModel
    ''' <summary>
    ''' Replaced with a new instance on every UpdatePage, which is why UpdatePage raises a change
    ''' notification for UnassignedDevices afterwards.
    ''' </summary>
    Private _unassignedDevices As New ObjectModel.ObservableCollection(Of Camera_ViewModel)

    ''' <summary>
    ''' Both the execute and can-execute paths accept only a Camera_ViewModel parameter; anything
    ''' else leaves the command disabled.
    ''' </summary>
    Private ReadOnly _selectDeviceCommand As New ConditionalCommand(Sub(j) SelectDevice(CType(j, Camera_ViewModel)), Function(j) SelectDeviceEnabled(j))
    Private ReadOnly _assign1Command As New SimpleCommand(Sub(j) Assign1())
    Private ReadOnly _assign2Command As New SimpleCommand(Sub(j) Assign2())
    Private ReadOnly _assign3Command As New SimpleCommand(Sub(j) Assign3())
    Private ReadOnly _assign4Command As New SimpleCommand(Sub(j) Assign4())
    Private ReadOnly _resetVideoModuleCommand As New SimpleCommand(Sub(j) ResetVideoModule())

    ''' <summary>
    ''' These commands are built with this view model and the name of their enabled property, and
    ''' SelectDevice, SetAsAvailable and the slot routines raise notifications for those names
    ''' whenever the inputs of those properties change.
    ''' </summary>
    Private ReadOnly _selectVideo1Command As New ConditionalCommand(Sub(j) SelectVideo1(), Function(j) SelectVideo1Enabled, Me, NameOf(SelectVideo1Enabled))
    Private ReadOnly _selectVideo2Command As New ConditionalCommand(Sub(j) SelectVideo2(), Function(j) SelectVideo2Enabled, Me, NameOf(SelectVideo2Enabled))
    Private ReadOnly _selectVideo3Command As New ConditionalCommand(Sub(j) SelectVideo3(), Function(j) SelectVideo3Enabled, Me, NameOf(SelectVideo3Enabled))
    Private ReadOnly _selectVideo4Command As New ConditionalCommand(Sub(j) SelectVideo4(), Function(j) SelectVideo4Enabled, Me, NameOf(SelectVideo4Enabled))
    ''' <summary>
    ''' The can-execute check only tests the parameter type; SetAsAvailable itself ignores cameras
    ''' that are already unassigned.
    ''' </summary>
    Private ReadOnly _setAsAvailableCommand As New ConditionalCommand(Sub(j) SetAsAvailable(CType(j, Camera_ViewModel)), Function(j) TypeOf j Is Camera_ViewModel)

#End Region 'Properties


#Region "CanExecute"

    ''' <summary>
    ''' Guards ResetVideoModule against being started again while its awaited close and restart are
    ''' still running.
    ''' </summary>
    Private _canRefreshDevices As Boolean = True

    Public ReadOnly Property CanRefreshDevices As Boolean
        Get
            Return _canRefreshDevices
        End Get
    End Property

#End Region 'CanExecute

#Region "Constructor"
    Public Overrides ReadOnly Property PageName As String
        Get
            Return aDB.Strings.Video_SingleView_Pagename
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
        ' Identity matters more than content here: Assign1 to Assign4 compare the dialog result to
        ' this exact instance.
        _emptyCamera = New Camera_ViewModel(Nothing)
    End Sub
#End Region 'Constructor


#Region "Public Properties"

    ''' <summary>
    ''' Written only through its backing field, by SelectDevice and by the UpdatePage and ClosePage
    ''' teardown, so SetSelection and ReleaseSelection calls stay paired with it.
    ''' </summary>
    Public ReadOnly Property SelectedDevice As Camera_ViewModel

    ''' <summary>
    ''' Each of the four slot properties holds a camera taken out of UnassignedDevices. UpdatePage
    ''' matches serials only against cameras still unassigned, so a rebuild places a camera in at
    ''' most one slot.
    ''' </summary>
    Public ReadOnly Property Video1 As Camera_ViewModel

    Public ReadOnly Property Video2 As Camera_ViewModel

    Public ReadOnly Property Video3 As Camera_ViewModel

    Public ReadOnly Property Video4 As Camera_ViewModel

    Public ReadOnly Property UnassignedDevices As ObjectModel.ObservableCollection(Of Camera_ViewModel)
        Get
            Return _unassignedDevices
        End Get
    End Property

#End Region 'Public Properties

#Region "commands"

    Public ReadOnly Property SelectDeviceCommand As Windows.Input.ICommand
        Get
            Return _selectDeviceCommand
        End Get
    End Property

    Public ReadOnly Property Assign1Command As Windows.Input.ICommand
        Get
            Return _assign1Command
        End Get
    End Property

    Public ReadOnly Property Assign2Command As Windows.Input.ICommand
        Get
            Return _assign2Command
        End Get
    End Property

    Public ReadOnly Property Assign3Command As Windows.Input.ICommand
        Get
            Return _assign3Command
        End Get
    End Property

    Public ReadOnly Property Assign4Command As Windows.Input.ICommand
        Get
            Return _assign4Command
        End Get
    End Property

    Public ReadOnly Property ResetVideoModuleCommand As Windows.Input.ICommand
        Get
            Return _resetVideoModuleCommand
        End Get
    End Property

    Public ReadOnly Property SelectVideo1Command As Windows.Input.ICommand
        Get
            Return _selectVideo1Command
        End Get
    End Property

    Public ReadOnly Property SelectVideo2Command As Windows.Input.ICommand
        Get
            Return _selectVideo2Command
        End Get
    End Property

    Public ReadOnly Property SelectVideo3Command As Windows.Input.ICommand
        Get
            Return _selectVideo3Command
        End Get
    End Property

    Public ReadOnly Property SelectVideo4Command As Windows.Input.ICommand
        Get
            Return _selectVideo4Command
        End Get
    End Property

    Public ReadOnly Property SetAsAvailableCommand As Windows.Input.ICommand
        Get
            Return _setAsAvailableCommand
        End Get
    End Property

#End Region 'commands

#Region "Conditional Commands"

    ''' <summary>
    ''' Pure type test on the command parameter; a Nothing parameter also yields False because
    ''' TypeOf fails on it.
    ''' </summary>
    Function SelectDeviceEnabled(p As Object) As Boolean
        If p IsNot Nothing AndAlso TypeOf p Is Camera_ViewModel Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A slot can take the selected camera only while the slot is empty. For example, with a
    ''' selected camera and Video1 already filled, this returns False and the SelectVideo1 command
    ''' is disabled.
    ''' </summary>
    Public ReadOnly Property SelectVideo1Enabled As Boolean
        Get
            If SelectedDevice IsNot Nothing And Video1 Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property SelectVideo2Enabled As Boolean
        Get
            If SelectedDevice IsNot Nothing And Video2 Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property SelectVideo3Enabled As Boolean
        Get
            If SelectedDevice IsNot Nothing And Video3 Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property SelectVideo4Enabled As Boolean
        Get
            If SelectedDevice IsNot Nothing And Video4 Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region 'Conditional Commands

#Region "Subs"

    ''' <summary>
    ''' Switching selection first clears the old camera's flag and releases it, then claims the new
    ''' one and records its serial in SingleSerial so UpdatePage can restore it later. Re-selecting
    ''' the current camera returns at once without any notifications. Passing Nothing just releases
    ''' the old selection.
    ''' </summary>
    Private Sub SelectDevice(device As Camera_ViewModel)
        If SelectedDevice IsNot Nothing Then
            If SelectedDevice Is device Then
                Exit Sub
            Else
                ' first unselect old selected device
                UnselectDevice(SelectedDevice)
                SelectedDevice.ReleaseSelection(Me)
            End If
        End If

        _SelectedDevice = device

        If SelectedDevice IsNot Nothing Then

            ' set new selected device
            SelectedDevice.SetSelection(Me)
            BlinkOneDevice(SelectedDevice)
            aDB.SingleSerial = SelectedDevice.SerialNumber

        End If

        ' The four enabled properties depend on SelectedDevice, so they are re-announced here for
        ' the SelectVideo commands to re-query.
        NotifyPropertyChanged(NameOf(SelectedDevice))
        NotifyPropertyChanged(NameOf(SelectVideo1Enabled))
        NotifyPropertyChanged(NameOf(SelectVideo2Enabled))
        NotifyPropertyChanged(NameOf(SelectVideo3Enabled))
        NotifyPropertyChanged(NameOf(SelectVideo4Enabled))

    End Sub

    ''' <summary>
    ''' Marks the camera selected and refreshes its tooltip and preview bindings, all inside the
    ''' delegate handed to aInvoke.Invoke rather than directly on the calling thread.
    ''' </summary>
    Private Sub BlinkOneDevice(device As Camera_ViewModel)
        If device Is Nothing Then Exit Sub
        aInvoke.Invoke(Sub()
                           device.IsSelected = True
                           device.NotifyPropertyChanged(NameOf(Camera_ViewModel.StreamButtonToolTip))
                           device.NotifyPropertyChanged(NameOf(Camera_ViewModel.StreamPreview))
                       End Sub)

    End Sub

    ''' <summary>
    ''' Opens a list dialog for slot 1 whose first entry is the empty placeholder followed by every
    ''' camera, with the current Video1 passed in. Cancelled and SelectedObject are read straight
    ''' after construction, so the dialog has finished by then. On a real choice the camera is
    ''' cleared from any other slot and stored in slot 1; on cancel the visual selection is
    ''' restored. Assign2 to Assign4 repeat this for their own slot.
    ''' </summary>
    Private Sub Assign1()

        ' All selection flags are cleared first so the dialog opens with no camera highlighted.
        For Each dev In aCameras
            dev.IsSelected = False
        Next

        Dim m As ObjectModel.ObservableCollection(Of SelectableObject_ViewModel) = New ObjectModel.ObservableCollection(Of SelectableObject_ViewModel)


        m.Add(_emptyCamera)

        _emptyCamera.IsSelected = False

        For Each c In aCameras
            m.Add(c)
            c.IsSelected = False
        Next

        Dim mainVidMod As WndMain_View

        ' The dialog's owner depends on whether the video menu runs in the external window or in
        ' the internal video module window.
        If aContainer.ExternalVideoMenu Then
            mainVidMod = aContainer.mainwindow
        Else
            'use internal video module window
            mainVidMod = aVideoModuleWindow
        End If

        Dim m_list As New WndListSelection_ViewModel(m, Video1, mainVidMod)

        If m_list.Cancelled = False Then
            Dim cam As Camera_ViewModel = m_list.SelectedObject
            ' Picking the placeholder, or getting no object back, empties the slot in aDB, and the
            ' rebuild in UpdatePage then leaves Video1 as Nothing.
            If cam Is Nothing OrElse cam Is _emptyCamera Then
                ' user selected empty space
                aDB.MultiSerial1 = String.Empty
                UpdatePage()
                UpdateVideoMenu()
                Exit Sub
            End If
            ' Keeps each camera in one slot. For example, choosing the camera currently in slot 3
            ' clears MultiSerial3, sets MultiSerial1 to its serial, and UpdatePage then shows it
            ' in Video1 with Video3 empty.
            If Video2 Is cam Then aDB.MultiSerial2 = String.Empty
            If Video3 Is cam Then aDB.MultiSerial3 = String.Empty
            If Video4 Is cam Then aDB.MultiSerial4 = String.Empty
            aDB.MultiSerial1 = cam.SerialNumber
            ' The newly assigned camera also becomes the selection, which UpdatePage restores
            ' through SingleSerial.
            aDB.SingleSerial = cam.SerialNumber
            UpdatePage()
            UpdateVideoMenu()
            Exit Sub
        Else
            ' unselect all vids again
            For Each dev In aCameras
                dev.IsSelected = False
            Next
            If SelectedDevice IsNot Nothing Then
                SelectedDevice.IsSelected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as Assign1 for slot 2: the chosen camera is removed from slots 1, 3 and 4, then
    ''' stored in MultiSerial2 and SingleSerial before the page is rebuilt.
    ''' </summary>
    Private Sub Assign2()

        For Each dev In aCameras
            dev.IsSelected = False
        Next

        Dim m As ObjectModel.ObservableCollection(Of SelectableObject_ViewModel) = New ObjectModel.ObservableCollection(Of SelectableObject_ViewModel)


        m.Add(_emptyCamera)

        _emptyCamera.IsSelected = False

        For Each c In aCameras
            m.Add(c)
            c.IsSelected = False
        Next

        Dim mainVidMod As WndMain_View

        If aContainer.ExternalVideoMenu Then
            mainVidMod = aContainer.mainwindow
        Else
            'use internal video module window
            mainVidMod = aVideoModuleWindow
        End If

        Dim m_list As New WndListSelection_ViewModel(m, Video2, mainVidMod)

        If m_list.Cancelled = False Then
            Dim cam As Camera_ViewModel = m_list.SelectedObject
            If cam Is Nothing OrElse cam Is _emptyCamera Then
                ' user selected empty space
                aDB.MultiSerial2 = String.Empty
                UpdatePage()
                UpdateVideoMenu()
                Exit Sub
            End If
            If Video1 Is cam Then aDB.MultiSerial1 = String.Empty
            If Video3 Is cam Then aDB.MultiSerial3 = String.Empty
            If Video4 Is cam Then aDB.MultiSerial4 = String.Empty
            aDB.MultiSerial2 = cam.SerialNumber
            aDB.SingleSerial = cam.SerialNumber
            UpdatePage()
            UpdateVideoMenu()
            Exit Sub
        Else
            ' unselect all vids again
            For Each dev In aCameras
                dev.IsSelected = False
            Next
            If SelectedDevice IsNot Nothing Then
                SelectedDevice.IsSelected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as Assign1 for slot 3, clearing the chosen camera from slots 1, 2 and 4 first.
    ''' </summary>
    Private Sub Assign3()

        For Each dev In aCameras
            dev.IsSelected = False
        Next

        Dim m As ObjectModel.ObservableCollection(Of SelectableObject_ViewModel) = New ObjectModel.ObservableCollection(Of SelectableObject_ViewModel)


        m.Add(_emptyCamera)

        _emptyCamera.IsSelected = False

        For Each c In aCameras
            m.Add(c)
            c.IsSelected = False
        Next

        Dim mainVidMod As WndMain_View

        If aContainer.ExternalVideoMenu Then
            mainVidMod = aContainer.mainwindow
        Else
            'use internal video module window
            mainVidMod = aVideoModuleWindow
        End If

        Dim m_list As New WndListSelection_ViewModel(m, Video3, mainVidMod)

        If m_list.Cancelled = False Then
            Dim cam As Camera_ViewModel = m_list.SelectedObject
            If cam Is Nothing OrElse cam Is _emptyCamera Then
                ' user selected empty space
                aDB.MultiSerial3 = String.Empty
                UpdatePage()
                UpdateVideoMenu()
                Exit Sub
            End If
            If Video1 Is cam Then aDB.MultiSerial1 = String.Empty
            If Video2 Is cam Then aDB.MultiSerial2 = String.Empty
            If Video4 Is cam Then aDB.MultiSerial4 = String.Empty
            aDB.MultiSerial3 = cam.SerialNumber
            aDB.SingleSerial = cam.SerialNumber
            UpdatePage()
            UpdateVideoMenu()
            Exit Sub
        Else
            ' unselect all vids again
            For Each dev In aCameras
                dev.IsSelected = False
            Next
            If SelectedDevice IsNot Nothing Then
                SelectedDevice.IsSelected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as Assign1 for slot 4, clearing the chosen camera from slots 1 to 3 first.
    ''' </summary>
    Private Sub Assign4()

        For Each dev In aCameras
            dev.IsSelected = False
        Next

        Dim m As ObjectModel.ObservableCollection(Of SelectableObject_ViewModel) = New ObjectModel.ObservableCollection(Of SelectableObject_ViewModel)


        m.Add(_emptyCamera)

        _emptyCamera.IsSelected = False

        For Each c In aCameras
            m.Add(c)
            c.IsSelected = False
        Next

        Dim mainVidMod As WndMain_View

        If aContainer.ExternalVideoMenu Then
            mainVidMod = aContainer.mainwindow
        Else
            'use internal video module window
            mainVidMod = aVideoModuleWindow
        End If

        Dim m_list As New WndListSelection_ViewModel(m, Video4, mainVidMod)

        If m_list.Cancelled = False Then
            Dim cam As Camera_ViewModel = m_list.SelectedObject
            If cam Is Nothing OrElse cam Is _emptyCamera Then
                ' user selected empty space
                aDB.MultiSerial4 = String.Empty
                UpdatePage()
                UpdateVideoMenu()
                Exit Sub
            End If
            If Video1 Is cam Then aDB.MultiSerial1 = String.Empty
            If Video2 Is cam Then aDB.MultiSerial2 = String.Empty
            If Video3 Is cam Then aDB.MultiSerial3 = String.Empty
            aDB.MultiSerial4 = cam.SerialNumber
            aDB.SingleSerial = cam.SerialNumber
            UpdatePage()

            UpdateVideoMenu()
            Exit Sub
        Else
            ' unselect all vids again
            For Each dev In aCameras
                dev.IsSelected = False
            Next
            If SelectedDevice IsNot Nothing Then
                SelectedDevice.IsSelected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected camera into empty slot 1 without a rebuild. If the camera sits in another
    ''' slot, that slot is emptied and its aDB serial cleared through the matching Remove routine;
    ''' otherwise it is taken out of the unassigned list. The checks repeat SelectVideo1Enabled, so
    ''' a direct call with slot 1 filled does nothing.
    ''' </summary>
    Private Sub SelectVideo1()
        If SelectedDevice IsNot Nothing AndAlso Video1 Is Nothing Then

            If SelectedDevice Is Video2 Then
                RemoveVideo2()
            ElseIf SelectedDevice Is Video3 Then
                RemoveVideo3()
            ElseIf SelectedDevice Is Video4 Then
                RemoveVideo4()
            Else
                If UnassignedDevices.Contains(SelectedDevice) Then
                    UnassignedDevices.Remove(SelectedDevice)
                End If
            End If

            _Video1 = SelectedDevice

            ' Persisting the serial means a later UpdatePage puts the same camera back in slot 1.
            aDB.MultiSerial1 = Video1.SerialNumber

            UpdateVideoMenu()

            NotifyPropertyChanged(NameOf(Video1))
            NotifyPropertyChanged(NameOf(SelectVideo1Enabled))

        End If
    End Sub

    ''' <summary>
    ''' Mirror of SelectVideo1 for slot 2, pulling the camera out of slot 1, 3 or 4 if it was there.
    ''' </summary>
    Private Sub SelectVideo2()
        If SelectedDevice IsNot Nothing AndAlso Video2 Is Nothing Then

            If SelectedDevice Is Video1 Then
                RemoveVideo1()
            ElseIf SelectedDevice Is Video3 Then
                RemoveVideo3()
            ElseIf SelectedDevice Is Video4 Then
                RemoveVideo4()
            Else
                If UnassignedDevices.Contains(SelectedDevice) Then
                    UnassignedDevices.Remove(SelectedDevice)
                End If
            End If

            _Video2 = SelectedDevice

            aDB.MultiSerial2 = Video2.SerialNumber

            UpdateVideoMenu()

            NotifyPropertyChanged(NameOf(Video2))
            NotifyPropertyChanged(NameOf(SelectVideo2Enabled))

        End If
    End Sub

    ''' <summary>
    ''' Mirror of SelectVideo1 for slot 3, pulling the camera out of slot 1, 2 or 4 if it was there.
    ''' </summary>
    Private Sub SelectVideo3()
        If SelectedDevice IsNot Nothing AndAlso Video3 Is Nothing Then

            If SelectedDevice Is Video1 Then
                RemoveVideo1()
            ElseIf SelectedDevice Is Video2 Then
                RemoveVideo2()
            ElseIf SelectedDevice Is Video4 Then
                RemoveVideo4()
            Else

                If UnassignedDevices.Contains(SelectedDevice) Then
                    UnassignedDevices.Remove(SelectedDevice)
                End If
            End If

            _Video3 = SelectedDevice

            aDB.MultiSerial3 = Video3.SerialNumber

            UpdateVideoMenu()

            NotifyPropertyChanged(NameOf(Video3))
            NotifyPropertyChanged(NameOf(SelectVideo3Enabled))

        End If
    End Sub

    ''' <summary>
    ''' Mirror of SelectVideo1 for slot 4, pulling the camera out of slot 1, 2 or 3 if it was there.
    ''' </summary>
    Private Sub SelectVideo4()
        If SelectedDevice IsNot Nothing AndAlso Video4 Is Nothing Then

            If SelectedDevice Is Video1 Then
                RemoveVideo1()
            ElseIf SelectedDevice Is Video2 Then
                RemoveVideo2()
            ElseIf SelectedDevice Is Video3 Then
                RemoveVideo3()
            Else

                If UnassignedDevices.Contains(SelectedDevice) Then
                    UnassignedDevices.Remove(SelectedDevice)
                End If
            End If

            _Video4 = SelectedDevice

            aDB.MultiSerial4 = Video4.SerialNumber

            UpdateVideoMenu()

            NotifyPropertyChanged(NameOf(Video4))
            NotifyPropertyChanged(NameOf(SelectVideo4Enabled))

        End If
    End Sub

    ''' <summary>
    ''' Returns a camera to the unassigned pool, emptying whichever slot held it along with its aDB
    ''' serial. Cameras already in the pool or Nothing are ignored, so a camera is never added
    ''' twice. The camera is appended at the end; name order is only restored by the next
    ''' UpdatePage.
    ''' </summary>
    Private Sub SetAsAvailable(cam As Camera_ViewModel)
        If UnassignedDevices.Contains(cam) = False AndAlso cam IsNot Nothing Then

            If cam Is Video1 Then
                RemoveVideo1()
            ElseIf cam Is Video2 Then
                RemoveVideo2()
            ElseIf cam Is Video3 Then
                RemoveVideo3()
            ElseIf cam Is Video4 Then
                RemoveVideo4()
            End If

            UnassignedDevices.Add(cam)

            ' Emptying a slot can turn its enabled property back on, so all four are re-announced
            ' for the commands.
            NotifyPropertyChanged(NameOf(SelectVideo1Enabled))
            NotifyPropertyChanged(NameOf(SelectVideo2Enabled))
            NotifyPropertyChanged(NameOf(SelectVideo3Enabled))
            NotifyPropertyChanged(NameOf(SelectVideo4Enabled))


        End If
    End Sub

    ''' <summary>
    ''' Clears slot 1 in both the view model and aDB. UpdatePage tests each serial with &lt;&gt;
    ''' Nothing, and VB treats a Nothing string as equal to an empty one, so this Nothing and the
    ''' String.Empty written by Assign1 both mean an empty slot.
    ''' </summary>
    Private Sub RemoveVideo1()
        aDB.MultiSerial1 = Nothing
        _Video1 = Nothing
        UpdateVideoMenu()
        NotifyPropertyChanged(NameOf(Video1))
        NotifyPropertyChanged(NameOf(SelectVideo1Enabled))
    End Sub

    Private Sub RemoveVideo2()
        aDB.MultiSerial2 = Nothing
        _Video2 = Nothing
        UpdateVideoMenu()
        NotifyPropertyChanged(NameOf(Video2))
        NotifyPropertyChanged(NameOf(SelectVideo2Enabled))
    End Sub

    Private Sub RemoveVideo3()
        aDB.MultiSerial3 = Nothing
        _Video3 = Nothing
        UpdateVideoMenu()
        NotifyPropertyChanged(NameOf(Video3))
        NotifyPropertyChanged(NameOf(SelectVideo3Enabled))
    End Sub

    Private Sub RemoveVideo4()
        aDB.MultiSerial4 = Nothing
        _Video4 = Nothing
        UpdateVideoMenu()
        NotifyPropertyChanged(NameOf(Video4))
        NotifyPropertyChanged(NameOf(SelectVideo4Enabled))
    End Sub

    ''' <summary>
    ''' Refreshes the video menu only when its video page exists and is the page currently shown;
    ''' otherwise the call does nothing.
    ''' </summary>
    Private Sub UpdateVideoMenu()
        If aContainer.VideoMenu_ViewModel IsNot Nothing AndAlso aContainer.VideoMenu_ViewModel.VideoPage IsNot Nothing AndAlso aContainer.VideoMenu_ViewModel.CurrentPage Is aContainer.VideoMenu_ViewModel.VideoPage Then
            aContainer.VideoMenu_ViewModel.VideoPage.UpdatePage()
        End If
    End Sub

    ''' <summary>
    ''' Stops any running stream, closes and restarts the video module, and restarts the stream only
    ''' if one was running before. The flag is cleared before the first await so a second invocation
    ''' during the restart returns immediately, and it is set again only after the optional stream
    ''' restart finishes.
    ''' </summary>
    Private Async Sub ResetVideoModule()
        If CanRefreshDevices = True Then

            aContainer.SetWaitCursor(True)

            _canRefreshDevices = False

            Dim restartstream As Boolean = False
            If StreamControl.IsStreaming Then
                restartstream = True
                StreamControl.Stop_Stream()
            End If

            Await VideoModule.VM_Close_Async()
            Await VideoModule.VM_Start_Async(0)

            If restartstream Then
                ' The stream is started on a thread-pool task and awaited, so the wait cursor
                ' stays on until it has started.
                Await Task.Run(Sub() StreamControl.Start_Stream(-1))
            End If

            _canRefreshDevices = True

            aContainer.SetWaitCursor(False)


        End If
    End Sub

    Private Sub UnselectDevice(device As Camera_ViewModel)
        If device IsNot Nothing Then
            device.IsSelected = False
        End If
    End Sub

    ''' <summary>
    ''' Handler for CameraListChanged; any change to the camera list triggers a full rebuild of the
    ''' page.
    ''' </summary>
    Private Sub SelectDevice_addEntries(sender As Object, e As EventArgs)
        UpdatePage()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole page from aDB. It drops the current slots and selection, rebuilds the
    ''' unassigned list from all cameras sorted by Name, moves cameras whose serial matches
    ''' MultiSerial1 to MultiSerial4 into their slots, and then restores the selection.
    ''' </summary>
    Friend Overrides Sub UpdatePage()
        ' Removing before adding keeps exactly one subscription no matter how often UpdatePage
        ' runs, so one list change causes one rebuild.
        RemoveHandler CameraListChanged, AddressOf SelectDevice_addEntries
        AddHandler CameraListChanged, AddressOf SelectDevice_addEntries

        UnselectDevice(Video1)
        UnselectDevice(Video2)
        UnselectDevice(Video3)
        UnselectDevice(Video4)
        UnselectDevice(SelectedDevice)

        _Video1 = Nothing
        _Video2 = Nothing
        _Video3 = Nothing
        _Video4 = Nothing

        If SelectedDevice IsNot Nothing Then
            SelectedDevice.ReleaseSelection(Me)
            _SelectedDevice = Nothing
            NotifyPropertyChanged(NameOf(SelectedDevice))
        End If

        ' Slots are filled only from this fresh list and each match is removed from it. If two
        ' MultiSerial values hold the same serial, the lower-numbered slot gets the camera and the
        ' later one stays empty. A serial with no connected camera also leaves its slot empty.
        _unassignedDevices = New ObjectModel.ObservableCollection(Of Camera_ViewModel)(aCameras.OrderBy(Function(c) c.Name))

        If aDB.MultiSerial1 <> Nothing Then
            For Each cam In UnassignedDevices
                If cam.SerialNumber = aDB.MultiSerial1 Then
                    _Video1 = cam
                    Exit For
                End If
            Next
            If Video1 IsNot Nothing Then
                UnassignedDevices.Remove(Video1)
            End If
        End If

        If aDB.MultiSerial2 <> Nothing Then
            For Each cam In UnassignedDevices
                If cam.SerialNumber = aDB.MultiSerial2 Then
                    _Video2 = cam
                    Exit For
                End If
            Next
            If Video2 IsNot Nothing Then
                UnassignedDevices.Remove(Video2)
            End If
        End If

        If aDB.MultiSerial3 <> Nothing Then
            For Each cam In UnassignedDevices
                If cam.SerialNumber = aDB.MultiSerial3 Then
                    _Video3 = cam
                    Exit For
                End If
            Next
            If Video3 IsNot Nothing Then
                UnassignedDevices.Remove(Video3)
            End If
        End If

        If aDB.MultiSerial4 <> Nothing Then
            For Each cam In UnassignedDevices
                If cam.SerialNumber = aDB.MultiSerial4 Then
                    _Video4 = cam
                    Exit For
                End If
            Next
            If Video4 IsNot Nothing Then
                UnassignedDevices.Remove(Video4)
            End If
        End If

        NotifyPropertyChanged(NameOf(Video1))
        NotifyPropertyChanged(NameOf(Video2))
        NotifyPropertyChanged(NameOf(Video3))
        NotifyPropertyChanged(NameOf(Video4))
        ' UnassignedDevices now refers to a new collection, so bindings must be told to fetch it
        ' again.
        NotifyPropertyChanged(NameOf(UnassignedDevices))

        ' Selects the camera whose serial equals SingleSerial and stops at the first match.
        For Each cam In aCameras
            cam.IsSelected = False
            If aDB.SingleSerial = cam.SerialNumber Then
                SelectDevice(cam)
                Exit For
            End If
        Next

        ' With no camera matching SingleSerial, the fallback is the first filled slot in order 1
        ' to 4, then the alphabetically first unassigned camera. SelectDevice writes that choice
        ' back to SingleSerial. With no cameras at all, nothing is selected.
        If SelectedDevice Is Nothing Then
            If Video1 IsNot Nothing Then
                SelectDevice(Video1)
                Exit Sub
            End If
            If Video2 IsNot Nothing Then
                SelectDevice(Video2)
                Exit Sub
            End If
            If Video3 IsNot Nothing Then
                SelectDevice(Video3)
                Exit Sub
            End If
            If Video4 IsNot Nothing Then
                SelectDevice(Video4)
                Exit Sub
            End If
            If UnassignedDevices.Count > 0 Then
                SelectDevice(UnassignedDevices(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same teardown as the start of UpdatePage, but it raises no change notifications and does not
    ''' rebuild. It empties the existing unassigned collection rather than replacing it, and
    ''' unsubscribes so camera list changes no longer rebuild this page.
    ''' </summary>
    Friend Overrides Sub ClosePage(Optional keepalive As Boolean = False)
        UnselectDevice(Video1)
        UnselectDevice(Video2)
        UnselectDevice(Video3)
        UnselectDevice(Video4)
        UnselectDevice(SelectedDevice)

        _Video1 = Nothing
        _Video2 = Nothing
        _Video3 = Nothing
        _Video4 = Nothing

        If SelectedDevice IsNot Nothing Then
            SelectedDevice.ReleaseSelection(Me)
            _SelectedDevice = Nothing
        End If

        _unassignedDevices.Clear()

        RemoveHandler CameraListChanged, AddressOf SelectDevice_addEntries
    End Sub

#End Region 'Subs

End Class
