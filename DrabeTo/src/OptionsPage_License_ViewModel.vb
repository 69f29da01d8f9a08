Imports System.Collections.ObjectModel
Imports LicenseLibrary

''' <summary>
''' The licences page of the options menu: the stored keys with their expiry and options, and the
''' new-licence window, where a key typed in is read, shown, and stored when it is valid.
''' </summary>
Public Class OptionsPage_License_ViewModel
    Inherits AxPageVM

    Private _closeWindow As Action
    Private _newKey As String = String.Empty
    Private _newLicense As License_ViewModel
    Private _message As String = String.Empty

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.Options_License_Pagename
        End Get
    End Property

    Public ReadOnly Property Licenses As New ObservableCollection(Of License_ViewModel)

    ''' <summary>
    ''' The key typed in the new-licence window; NewLicense shows what it holds.
    ''' </summary>
    Public Property NewKey As String
        Get
            Return _newKey
        End Get
        Set(value As String)
            _newKey = If(value, String.Empty)
            _newLicense = New License_ViewModel(New License(_newKey))
            NotifyPropertyChanged(NameOf(NewKey))
            NotifyPropertyChanged(NameOf(NewLicense))
        End Set
    End Property

    Public ReadOnly Property NewLicense As License_ViewModel
        Get
            Return _newLicense
        End Get
    End Property

    ''' <summary>
    ''' What became of the last key added.
    ''' </summary>
    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property OpenCreationCommand As System.Windows.Input.ICommand = New SimpleCommand(Sub(arg) OpenCreation_Action())
    Public ReadOnly Property AddLicenseCommand As System.Windows.Input.ICommand = New SimpleCommand(Sub(arg) AddLicense_Action())
    Public ReadOnly Property CancelCreationCommand As System.Windows.Input.ICommand = New SimpleCommand(Sub(arg) CancelCreation_Action())

    Public Sub New(ByVal menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Friend Overrides Sub UpdatePage()
        Licenses.Clear()
        For Each l In LicenseModule.LM_StoredLicenses
            Licenses.Add(New License_ViewModel(l))
        Next
    End Sub

    Private Sub OpenCreation_Action()
        NewKey = String.Empty
        _message = String.Empty
        NotifyPropertyChanged(NameOf(Message))
        Dim wnd As New WndNewLicense_View(Me)
        _closeWindow = AddressOf wnd.Close
        wnd.ShowDialog()
    End Sub

    ''' <summary>
    ''' Stores the key when the licence module accepts it, and saves the settings so that it is kept.
    ''' </summary>
    Private Sub AddLicense_Action()
        Dim strings = A.AppState.GetAPP_Settings.Strings
        Select Case LicenseModule.LM_AddLicense(NewKey)
            Case LicenseResult.AddedSuccessfully
                _message = strings.Dialog_LicenseModule_AddedSuccessfully
                SensorsLibrary.SensorModule.SM_Unlocked_Lorrotro = LicenseModule.LM_Unlocked_Lorrotro
                A.AppState.GetAPP_Settings.SaveConfiguration(True)
                UpdatePage()
            Case LicenseResult.KeyExisting
                _message = strings.Dialog_LicenseModule_KeyExisting
            Case LicenseResult.Expired
                _message = strings.Dialog_LicenseModule_Expired
            Case Else
                _message = strings.Dialog_LicenseModule_KeyInvalid
        End Select
        NotifyPropertyChanged(NameOf(Message))
    End Sub

    Private Sub CancelCreation_Action()
        Dim close = _closeWindow
        _closeWindow = Nothing
        If close IsNot Nothing Then close()
    End Sub

End Class
