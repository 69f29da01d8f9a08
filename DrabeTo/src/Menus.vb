''' <summary>
''' The main menu page under the name the navigator uses (no parent menu).
''' </summary>
Public Class MainMenu_ViewModel
    Inherits MainPage_ViewModel

    Public Sub New()
        MyBase.New(Nothing)
    End Sub
End Class

''' <summary>
''' The archived dives of the dive area, opened from the main menu.
''' </summary>
Public Class ArchivedDivesMenu_ViewModel
    Inherits AxMenuVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.ArchivedDives_Menu_Title
        End Get
    End Property

    Public Sub New()
        MyBase.New(Nothing)
        Pages.Add(New DivePage_ArchivedDives_ViewModel(Me))
        _currentpage = Pages(0)
    End Sub
End Class

''' <summary>
''' Employees, contacts and locations.
''' </summary>
Public Class BusinessMenu_ViewModel
    Inherits AxMenuVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.Business_Menu_Title
        End Get
    End Property

    Public Sub New()
        MyBase.New(Nothing)
        Pages.Add(New BusinessPage_Objects_ViewModel(Me, BusinessObjectTypes.Employee))
        Pages.Add(New BusinessPage_Objects_ViewModel(Me, BusinessObjectTypes.Contact))
        Pages.Add(New BusinessPage_Objects_ViewModel(Me, BusinessObjectTypes.Location))
        Pages.Add(New DivePage_DataExport_ViewModel(Me))
        _currentpage = Pages(0)
    End Sub
End Class

''' <summary>
''' The workstation's options: the presets for new projects and dives.
''' </summary>
Public Class OptionsMenu_ViewModel
    Inherits AxMenuVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.Options_Menu_Title
        End Get
    End Property

    Public Sub New()
        MyBase.New(Nothing)
        Pages.Add(New OptionsPage_Presets_ViewModel(Me))
        Pages.Add(New OptionsPage_License_ViewModel(Me))
        _currentpage = Pages(0)
    End Sub
End Class
