Imports System.Collections.ObjectModel

''' <summary>
''' The program's stores of employees, contacts, locations and projects, created at start on the
''' data folder (DataRootPath) and shared by the pages through Data.
''' </summary>
Public Class DataInterface

    ''' <summary>
    ''' The data folder, ending with a directory separator.
    ''' </summary>
    Public Shared Property DataRootPath As String
    Public Shared Property Data As DataInterface

    Friend ReadOnly Property DB_Employees As IData_AxEmployees
    Friend ReadOnly Property DB_Contacts As IData_AxContacts
    Friend ReadOnly Property DB_Locations As IData_AxLocations
    Friend ReadOnly Property DB_Projects As IData_AxProjects
    Friend ReadOnly Property Projects As ProjectManager

    Private ReadOnly _Employees As New ObservableCollection(Of AxEmployee_ViewModel)
    Public ReadOnly Property Employees As ObservableCollection(Of AxEmployee_ViewModel)
        Get
            Return _Employees
        End Get
    End Property

    ''' <summary>
    ''' Opens the stores in rootpath and makes them the program's data; the project registry is
    ''' handed to A.AppState before it is read, as reading a project may copy the current one.
    ''' </summary>
    Friend Shared Function Initialize(rootpath As String) As DataInterface
        If Not rootpath.EndsWith(IO.Path.DirectorySeparatorChar) Then rootpath &= IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(rootpath)
        DataRootPath = rootpath
        Data = New DataInterface(rootpath)
        A.AppState.Projects = Data.Projects
        Data.Projects.Load()
        Return Data
    End Function

    Private Sub New(rootpath As String)
        DB_Employees = New XmlFile_AxEmployees(rootpath)
        DB_Contacts = New XmlFile_AxContacts(rootpath)
        DB_Locations = New XmlFile_AxLocations(rootpath)
        DB_Projects = New XmlFile_AxProjects(rootpath)
        LoadEmployees()
        Projects = New ProjectManager(DB_Projects)
    End Sub

    Friend Sub LoadEmployees()
        _Employees.Clear()
        For Each r In DB_Employees.GetReferences()
            Dim emp As AxEmployee = DB_Employees.GetSingle(r.ID)
            If emp IsNot Nothing Then _Employees.Add(New AxEmployee_ViewModel(emp, DB_Employees))
        Next
    End Sub

    ''' <summary>
    ''' Stores the employee and lists it; Nothing when the store refused it.
    ''' </summary>
    Friend Function AddAxEmployee(emp As AxEmployee, updateifexists As Boolean) As AxEmployee_ViewModel
        If Not DB_Employees.Add(emp, updateifexists) Then Return Nothing
        Dim vm As AxEmployee_ViewModel = _Employees.FirstOrDefault(Function(e) e.ID = emp.ID)
        If vm Is Nothing Then
            vm = New AxEmployee_ViewModel(emp, DB_Employees)
            _Employees.Add(vm)
        Else
            vm.GetEmployeeData()
        End If
        Return vm
    End Function

    Friend Function RemoveAxEmployee(vm As AxEmployee_ViewModel) As Boolean
        If Not DB_Employees.Delete(vm.AxEmployee) Then Return False
        _Employees.Remove(vm)
        Return True
    End Function

End Class

''' <summary>
''' The program's data under the name the dive log uses.
''' </summary>
Partial Public NotInheritable Class AppGlobals
    Public Shared ReadOnly Property Database As DataInterface
        Get
            Return DataInterface.Data
        End Get
    End Property
End Class
