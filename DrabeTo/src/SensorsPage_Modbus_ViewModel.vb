' Backs a page that lists Modbus devices and lets the user select, add, scan for, rename and
' delete them. Every change goes to the sensor module through SM calls and to the shared
' DS.DS_Modbus list together. UpdateDisplay then rebuilds the sorted DisplayedModbus copy that the
' view binds to. SelectedMb holds the one selected device and drives which commands are enabled.
' ClosePage offers to save edited devices before emptying the list.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports SensorsLibrary
Imports SM = SensorsLibrary.SensorModule
Imports LS = LicenseLibrary.LicenseModule

Public Class SensorsPage_Modbus_ViewModel : Inherits AxPageVM


#Region "Page Properties"
    Public Overrides ReadOnly Property PageName As String
        Get
            Return _PageName
        End Get
    End Property
    Dim _PageName As String
    Public Overrides ReadOnly Property PageIsLocked As Boolean
        Get
            ' The page is locked whenever the license module reports Modbus as not unlocked.
            Return Not LS.LM_Unlocked_Modbus
        End Get
    End Property


    Public Event MbClicked As EventHandler

    Public ReadOnly Property DisplayedModbus As New ObservableCollection(Of Modbus_ViewModel)
    Private _SelectedMb As Modbus_ViewModel
    ''' <summary>
    ''' The setter keeps the IsSelected flags in step, so at most one view model is marked selected.
    ''' Setting Nothing clears the mark on the old item and raises MbClicked with no selection.
    ''' </summary>
    Public Property SelectedMb As Modbus_ViewModel
        Get
            Return _SelectedMb
        End Get
        Set(value As Modbus_ViewModel)
            If _SelectedMb IsNot Nothing Then _SelectedMb.IsSelected = False
            _SelectedMb = value
            If _SelectedMb IsNot Nothing Then _SelectedMb.IsSelected = True
            RaiseEvent MbClicked(Me, Nothing) ' Update Modbus Control to change selected Modbus.

            ' The enabled states depend on SelectedMb, so they are re-announced after every
            ' selection change.
            NotifyPropertyChanged(NameOf(DeleteEnabled))
            NotifyPropertyChanged(NameOf(EditEnabled))
            NotifyPropertyChanged(NameOf(DeleteEnabled))

        End Set
    End Property

#End Region


    Public ReadOnly Property ScanningData As ScanningData
        Get
            Return SM.SM_ScanningData
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
        _PageName = Tx.Strings.Sensors_Modbus_Pagename
    End Sub

#Region "Commands"

    Private ReadOnly _ClickMbCommand As New ConditionalCommand(AddressOf ClickMb, AddressOf ClickMbEnabled)
    Private ReadOnly _NewMbCommand As New SimpleCommand(AddressOf NewModbus)
    Private ReadOnly _AutoFindMbCommand As New SimpleCommand(AddressOf AutoFindModbus)
    ''' <summary>
    ''' Unlike the click command, these commands receive this view model and the name of the
    ''' property their predicate reads, which ties them to that property's change notifications.
    ''' </summary>
    Private ReadOnly _EditMbCommand As New ConditionalCommand(AddressOf EditMb, Function() EditEnabled, Me, NameOf(EditEnabled))
    Private ReadOnly _DeleteMbCommand As New ConditionalCommand(AddressOf DeleteMb, Function() DeleteEnabled, Me, NameOf(DeleteEnabled))
    Private ReadOnly _DeleteAllMbCommand As New ConditionalCommand(AddressOf DeleteAllMb, Function() DeleteAllEnabled, Me, NameOf(DeleteAllEnabled))

    Public ReadOnly Property ClickMbCommand As ICommand
        Get
            Return _ClickMbCommand
        End Get
    End Property

    Public ReadOnly Property EditMbCommand As ICommand
        Get
            Return _EditMbCommand
        End Get
    End Property

    Public ReadOnly Property DeleteMbCommand As ICommand
        Get
            Return _DeleteMbCommand
        End Get
    End Property

    Public ReadOnly Property DeleteAllMbCommand As ICommand
        Get
            Return _DeleteAllMbCommand
        End Get
    End Property

    Public ReadOnly Property NewMbCommand As ICommand
        Get
            Return _NewMbCommand
        End Get
    End Property

    Public ReadOnly Property AutoFindMbCommand As ICommand
        Get
            Return _AutoFindMbCommand
        End Get
    End Property

    ''' <summary>
    ''' TypeOf already fails for Nothing, so any non-Modbus_ViewModel parameter, including a missing
    ''' one, disables the click.
    ''' </summary>
    Public Function ClickMbEnabled(p) As Boolean
        Return p IsNot Nothing AndAlso TypeOf p Is Modbus_ViewModel
    End Function

    Public ReadOnly Property EditEnabled As Boolean
        Get
            Return SelectedMb IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property DeleteEnabled As Boolean
        Get
            ' The selected item must also still be in DS.DS_Modbus, not only shown on the page.
            Return SelectedMb IsNot Nothing AndAlso DS.DS_Modbus.Contains(SelectedMb)
        End Get
    End Property

    Public ReadOnly Property DeleteAllEnabled As Boolean
        Get
            ' If DS_Modbus is Nothing, the null-conditional comparison yields Nothing, which
            ' Return converts to False.
            Return DS.DS_Modbus?.Count > 0
        End Get
    End Property

#End Region
#Region "Commands functions"

    Private Sub ClickMb(d As Modbus_ViewModel)
        ' Clicking the item that is already selected deselects it, so clicks toggle.
        SelectedMb = If(d Is SelectedMb, Nothing, d)
    End Sub

    Private Sub NewModbus()
        SelectedMb = Nothing ' To clear selected Modbus
        Dim wnd = New Wnd_UserInput(Tx.Modbus_Input_Id, Tx.Modbus_New_Defaultname, My.Application.MainWindow, False)
        wnd.ShowDialog()
        If wnd.Result = MbResult.Apply Then
            Try
                ' Non-numeric text makes Parse throw. The Catch below then shows an error and
                ' reopens the prompt, for example after typing "12a".
                Dim devAd = Integer.Parse(wnd.OutputText)

                ' Check if address already exist

                Dim exist As Boolean = False
                For Each m In DS.DS_Modbus
                    ' Every existing device is scanned, and a match stops the add.
                    If m.DeviceAddress = wnd.OutputText Then
                        exist = True
                        Exit For
                    End If
                Next

                If exist Then
                    Dim wndd = New Wnd_MsgBox(Tx.MSG_DeviceAddressAlreadyExist, MbButtons.ok, My.Application.MainWindow, False)
                    wndd.ShowDialog()
                    ' Each retry is a nested call, and the chain only ends when the user enters a
                    ' usable address or leaves the dialog without Apply.
                    NewModbus()
                Else
                    ' The module may refuse the address and return Nothing, in which case nothing
                    ' is added to DS.DS_Modbus or the display.
                    Dim md = SM.SM_AddModbus(devAd, Tx.Modbus_New_Defaultname)
                    If md IsNot Nothing Then
                        Dim d = New Modbus_ViewModel(md)
                        DS.DS_Modbus.Add(d)
                        UpdateDisplay()
                        NotifyPropertyChanged(NameOf(DeleteAllEnabled))
                    End If
                End If

            Catch ex As Exception
                Dim wndd = New Wnd_MsgBox(Tx.MSG_NoGoodAddress, MbButtons.ok, My.Application.MainWindow, False)
                wndd.ShowDialog()
                NewModbus()
            End Try
        End If

    End Sub

    Private Sub EditMb()
        ' The prompt is pre-filled with the current name.
        Dim wnd = New Wnd_UserInput(Tx.Modbus_Input_Id, SelectedMb.DeviceName, My.Application.MainWindow, False)
        wnd.ShowDialog()
        If wnd.Result = MbResult.Apply Then
            ' Blank or whitespace-only input leaves the name untouched.
            If Not String.IsNullOrWhiteSpace(wnd.OutputText) Then
                ' Update
                SelectedMb.DeviceName = wnd.OutputText
                ' The new name is saved to the module first. Selection is then cleared and the
                ' list rebuilt, because sorting by name can move the item.
                SM.SM_UpdateModbus(SelectedMb.Modbus)
                SelectedMb = Nothing
                UpdateDisplay()
            End If
        End If

    End Sub

    Private Sub DeleteMb()
        ' The device address is placed between the two halves of the confirmation text.
        Dim dialogText = Tx.MSG_DoYouWantToDeleteModbus1 & SelectedMb.DeviceAddress & Tx.MSG_DoYouWantToDeleteModbus2
        Dim wnd = New Wnd_MsgBox(dialogText, MbButtons.yesno, My.Application.MainWindow, False)
        wnd.ShowDialog()

        If wnd.result = MbResult.Yes Then
            ' SelectedMb still refers to the item until the line that clears it, so it can be
            ' removed from the module and DS and then disconnected.
            SM.SM_RemoveModbus(SelectedMb.Modbus)
            DS.DS_Modbus.Remove(SelectedMb)
            SelectedMb.Disconnect()
            SelectedMb = Nothing
            UpdateDisplay()
            NotifyPropertyChanged(NameOf(DeleteAllEnabled))
        End If
    End Sub

    Private Sub DeleteAllMb()
        Dim dialogText = Tx.MSG_DoYouWantToDeleteAllModbus
        Dim wnd = New Wnd_MsgBox(dialogText, MbButtons.yesno, My.Application.MainWindow, False)
        wnd.ShowDialog()

        If wnd.Result = MbResult.Yes Then
            ' Walking from the last index down keeps the remaining lower indices valid as items
            ' are removed.
            For i As Integer = DS.DS_Modbus.Count - 1 To 0 Step -1
                Dim md = DS.DS_Modbus(i)
                SM.SM_RemoveModbus(md.Modbus)
                DS.DS_Modbus.Remove(md)
                md.Disconnect()
            Next
            SelectedMb = Nothing
            UpdateDisplay()
            NotifyPropertyChanged(NameOf(DeleteAllEnabled))
        End If
    End Sub

    Private Async Sub AutoFindModbus()
        ' A scan already in progress makes this a no-op, so repeated clicks don't start
        ' overlapping scans.
        If SM.SM_ScanningData.Scanning Then Exit Sub

        SelectedMb = Nothing 'deselect modbus if selected.
        Dim ExistedAddress As New List(Of Integer)

        ' Control returns to the UI while the scan runs. The result is still filtered by type
        ' below.
        Dim sensors = Await SensorsLibrary.SensorModule.SM_ScanForSensors_Async({SensorsLibrary.SensorTypes.Modbus})

        For Each s In sensors
            If s.Type = SensorsLibrary.SensorTypes.Modbus Then ExistedAddress.Add(s.Address)
        Next

        ' List all possible modbus address in DDM files :
        Dim dsAddress As New List(Of Integer)
        For Each l In DS.DS_Modbus
            ' Stored addresses are text and are converted so they can be compared with the integer
            ' scan results.
            Dim a = Integer.Parse(l.DeviceAddress)
            dsAddress.Add(a)
        Next

        ' Make a list of address not in DDMfiles
        Dim newmb = ExistedAddress.Except(dsAddress)

        ' Add those modbus :
        Dim md As SensorsLibrary.IModbus
        Dim d As Modbus_ViewModel
        Dim count As Integer = 0
        ' Except yields distinct addresses not already present. For example, a scan of {3,5,5,7}
        ' against stored {5} gives {3,7}.
        For Each i As Integer In newmb
            dsAddress.Add(i)
            md = SM.SM_AddModbus(i, Tx.Modbus_New_Defaultname)
            If md IsNot Nothing Then
                d = New Modbus_ViewModel(md)
                DS.DS_Modbus.Add(d)
                ' The display is rebuilt after each accepted device, not once at the end.
                UpdateDisplay()
                count += 1
            End If
        Next

        ' Show result
        If count > 0 Then
            ' The count only includes devices the module accepted, so refused addresses don't
            ' appear in the found message.
            NotifyPropertyChanged(NameOf(DeleteAllEnabled))
            Dim dialogText = count.ToString & Tx.MSG_ModbusFound
            Dim wnd As New Wnd_MsgBox(dialogText, MbButtons.ok, My.Application.MainWindow, False)
            wnd.ShowDialog()
        Else
            Dim dialogText = Tx.MSG_NoDevice
            Dim wnd As New Wnd_MsgBox(dialogText, MbButtons.ok, My.Application.MainWindow, False)
            wnd.ShowDialog()

        End If

    End Sub


#End Region

#Region "Page management"
    ''' <summary>
    ''' A refresh drops any selection and re-reads DS.DS_Modbus.
    ''' </summary>
    Friend Overrides Sub UpdatePage()
        SelectedMb = Nothing
        UpdateDisplay()
        NotifyPropertyChanged(NameOf(DeleteAllEnabled))
    End Sub
    Friend Overrides Sub ClosePage(Optional force As Boolean = False)


        ' Ask if we want to save modifications 

        Dim modified As Boolean = False
        ' Only displayed devices are checked for unsaved edits.
        For Each m In DisplayedModbus
            If m.IsModified Then
                modified = True
                Exit For
            End If
        Next

        If modified Then
            Dim dialogText = Tx.MSG_UnsaveModificationInModbus
            Dim wnd = New Wnd_MsgBox(dialogText, MbButtons.yesno, My.Application.MainWindow, False)
            wnd.ShowDialog()

            If wnd.result = MbResult.Yes Then
                ' Answering Yes saves every displayed device, not just modified ones, and clears
                ' their flags. Answering No saves nothing.
                For Each m In DisplayedModbus
                    SM.SM_UpdateModbus(m.Modbus)
                    m.IsModified = False
                Next
            End If

        End If

        ' The list is emptied even when changes were not saved.
        DisplayedModbus?.Clear()

        SelectedMb = Nothing
    End Sub
#End Region

    Private Sub UpdateDisplay()
        ' A new collection replaces the old one, so the view learns of it through the property
        ' notification below rather than through collection events. Sorting by Not IsActive puts
        ' active devices first, because False orders before True, and then sorts by name. For
        ' example, inactive "A" and active "B" display as B, A.
        _DisplayedModbus = New ObservableCollection(Of Modbus_ViewModel)(From n In DS.DS_Modbus
                                                                         Order By Not n.IsActive, n.DeviceName)
        NotifyPropertyChanged(NameOf(DisplayedModbus))

    End Sub

End Class
