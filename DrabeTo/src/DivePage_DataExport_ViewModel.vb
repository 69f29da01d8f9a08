Imports System.Collections.ObjectModel
Imports System.Windows.Input

''' <summary>
''' Export of an employee with all his dives to a zip file, and import of such a file.
''' </summary>
Public Class DivePage_DataExport_ViewModel
    Inherits AxPageVM

    Private _SelectedEmployee As AxEmployee_ViewModel
    Private ReadOnly _ExportCommand As ConditionalCommand
    ''' <summary>
    ''' Whatever Import returns replaces the current selection, which also re-evaluates whether
    ''' export is possible.
    ''' </summary>
    Private ReadOnly _ImportCommand As New SimpleCommand(Sub(p) SelectedEmployee = Data_AxEmployeesExportImport.Import())

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.Business_EmployeesSubmenu_Title
        End Get
    End Property
    Public ReadOnly Property Employees As ObservableCollection(Of AxEmployee_ViewModel)
        Get
            ' The page shows the program's shared employee list as is.
            Return DataInterface.Data.Employees
        End Get
    End Property
    Public Property SelectedEmployee As AxEmployee_ViewModel
        Get
            Return _SelectedEmployee
        End Get
        Set(value As AxEmployee_ViewModel)
            _SelectedEmployee = value
            ' ExportCommand listens for this property name to re-check whether it can run.
            NotifyPropertyChanged(NameOf(SelectedEmployee))
        End Set
    End Property
    Public ReadOnly Property ExportCommand As ICommand
        Get
            Return _ExportCommand
        End Get
    End Property
    Public ReadOnly Property ImportCommand As ICommand
        Get
            Return _ImportCommand
        End Get
    End Property

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
        ' Built here rather than at the field because it refers to Me; export is enabled only
        ' while an employee is selected, and the check is refreshed each time SelectedEmployee is
        ' notified.
        _ExportCommand = New ConditionalCommand(Sub(p) Data_AxEmployeesExportImport.Export(SelectedEmployee), Function(p) SelectedEmployee IsNot Nothing, Me, NameOf(SelectedEmployee))
    End Sub
End Class
