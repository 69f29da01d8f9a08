' Video menu that creates three pages (single view, multi view and options), lists them in Pages
' and starts on the single view. Page updates and closes go to whichever page is current. Tab
' visibility and the commands follow the global main view model's ExternalVideoMenu and IsMenuTabs
' settings.
Imports System.Windows.Input

Public Class VidMenu_ViewModel
    Inherits AxMenuVM

    Overrides Readonly Property PageName As String
        Get
            Return gAxApp.Strings.Video_Menu_Title
        End Get
    End Property

    Friend VSingle As VidPage_SingleDisplay_ViewModel

    ''' <summary>
    ''' The single view page, which the pages refresh after a change of the camera slots.
    ''' </summary>
    Friend ReadOnly Property VideoPage As VidPage_SingleDisplay_ViewModel
        Get
            Return VSingle
        End Get
    End Property

    Private VMulti As VidPage_MultiDisplay_ViewModel
    Private VOpts As VidPage_Options_ViewModel

    Public ReadOnly Property ExternalVideoMenu As Boolean
        Get
            Return gAxMainVM.ExternalVideoMenu
        End Get
    End Property

    Public Overrides ReadOnly Property IsMenuTabs As Boolean
        Get

            ' An external video menu always shows as tabs.
            If ExternalVideoMenu Then Return True
            'Do not change this
            Return gAxMainVM.IsMenuTabs
        End Get
    End Property

    Public Overrides ReadOnly Property HideTabs As Boolean
        Get
            ' And binds tighter than Or, so this reads (IsMenuTabs And at most one page) Or
            ' FullscreenMulti. With three pages added, the first part is false, and the result
            ' follows FullscreenMulti.
            If gAxMainVM.IsMenuTabs And Pages.Count <= 1 Or VMulti.FullscreenMulti Then Return True

            Return False
        End Get
    End Property

    Private ReadOnly OpenNewWin As ConditionalCommand
    Public ReadOnly Property OpenNewWindowCommand As ICommand
        Get
            Return OpenNewWin
        End Get
    End Property
    Private ReadOnly GoDiveMenu As SimpleCommand
    Public ReadOnly Property GoToDiveMenuCommand As ICommand
        Get
            Return GoDiveMenu
        End Get
    End Property

    Sub New()
        MyBase.New(Nothing)

        ' Enabled only when this menu is not already the external one.
        OpenNewWin = New ConditionalCommand(AddressOf CallOpenVideoWindow, Function() Not ExternalVideoMenu)
        GoDiveMenu = New SimpleCommand(AddressOf CallGoToDiveMenu)

        VSingle = New VidPage_SingleDisplay_ViewModel(Me)
        VMulti = New VidPage_MultiDisplay_ViewModel(Me)
        VOpts = New VidPage_Options_ViewModel(Me)

        Pages.Add(VSingle)
        Pages.Add(VMulti)
        Pages.Add(VOpts)

        _currentpage = VSingle

    End Sub
    Private Sub CallOpenVideoWindow()
        gAxMainVM.OpenVideoWindow()
    End Sub
    Private Sub CallGoToDiveMenu()
        gAxMainVM.GoToDiveMenu()
    End Sub
    Friend Overrides Sub UpdatePage()
        ' Does nothing when no page is current.
        CurrentPage?.UpdatePage()
    End Sub

    Friend Overrides Sub ClosePage(Optional force As Boolean = False)
        CurrentPage?.ClosePage(force)
    End Sub

End Class
