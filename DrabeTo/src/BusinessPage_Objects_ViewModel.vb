Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports DataStorageLibrary

''' <summary>
''' A business page: the employees, the contacts or the locations of the program's stores, listed
''' by reference, with an editor for the one selected or a new one.
''' </summary>
Public Class BusinessPage_Objects_ViewModel
    Inherits AxPageVM

    ''' <summary>
    ''' Picks the store, the editor kind and the page name; any value other than Contact or Location
    ''' is handled as employees throughout.
    ''' </summary>
    Private ReadOnly _Type As BusinessObjectTypes
    ''' <summary>
    ''' Stays Nothing until the first UpdatePage, and until then the SelectedReference setter leaves
    ''' the editor alone.
    ''' </summary>
    Private _Editor As IBusinessObjectUC
    Private _SelectedReference As ItemReference
    Private ReadOnly _References As New ObservableCollection(Of ItemReference)
    ''' <summary>
    ''' Clearing the selection goes through the setter, which hands the editor Nothing and so starts
    ''' a new object.
    ''' </summary>
    Private ReadOnly _NewCommand As New SimpleCommand(Sub(p) SelectedReference = Nothing)
    Private ReadOnly _SaveCommand As New SimpleCommand(Sub(p) SaveObject())
    ''' <summary>
    ''' Built in the constructor because it needs Me as the owner whose SelectedReference changes
    ''' re-enable it.
    ''' </summary>
    Private ReadOnly _DeleteCommand As ConditionalCommand

    Public Overrides ReadOnly Property PageName As String
        Get
            Select Case _Type
                Case BusinessObjectTypes.Contact
                    Return A.AppState.GetAPP_Settings.Strings.Business_Contacts_Pagename
                Case BusinessObjectTypes.Location
                    Return A.AppState.GetAPP_Settings.Strings.Business_Locations_Pagename
                Case Else
                    Return A.AppState.GetAPP_Settings.Strings.Business_Employees_Pagename
            End Select
        End Get
    End Property

    Public ReadOnly Property References As ObservableCollection(Of ItemReference)
        Get
            Return _References
        End Get
    End Property
    Public ReadOnly Property Editor As IBusinessObjectUC
        Get
            Return _Editor
        End Get
    End Property
    ''' <summary>
    ''' The editor gets a copy of the object selected; Nothing gives it a new object.
    ''' </summary>
    Public Property SelectedReference As ItemReference
        Get
            Return _SelectedReference
        End Get
        Set(value As ItemReference)
            _SelectedReference = value
            ' The object is read from the store again by ID on each selection, and the editor
            ' copies it, so edits stay off the listed data until saved.
            If _Editor IsNot Nothing Then _Editor.SetDataObject(If(value Is Nothing, Nothing, GetObject(value.ID)))
            ' Besides the view, this raise tells DeleteCommand to ask its predicate again.
            NotifyPropertyChanged(NameOf(SelectedReference))
        End Set
    End Property
    Public ReadOnly Property NewCommand As ICommand
        Get
            Return _NewCommand
        End Get
    End Property
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return _SaveCommand
        End Get
    End Property
    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return _DeleteCommand
        End Get
    End Property

    Public Sub New(menu As AxMenuVM, type As BusinessObjectTypes)
        MyBase.New(menu)
        _Type = type
        ' Delete is enabled only while a reference is selected; the owner link re-checks this each
        ' time SelectedReference is raised.
        _DeleteCommand = New ConditionalCommand(Sub(p) DeleteObject(), Function(p) SelectedReference IsNot Nothing, Me, NameOf(SelectedReference))
    End Sub

    ''' <summary>
    ''' The editor is made when the page is first shown; the list is read again each time.
    ''' </summary>
    Friend Overrides Sub UpdatePage()
        ' One editor is made per page, of the kind matching _Type; SaveObject's DirectCast depends
        ' on that match.
        If _Editor Is Nothing Then
            Select Case _Type
                Case BusinessObjectTypes.Contact
                    _Editor = New BusinessUC_ContactEdit_ViewModel
                Case BusinessObjectTypes.Location
                    _Editor = New BusinessUC_LocationEdit_ViewModel
                Case Else
                    _Editor = New BusinessUC_EmployeeEdit_ViewModel
            End Select
            NotifyPropertyChanged(NameOf(Editor))
        End If
        ' The list is rebuilt from the store on every update, sorted by RefName: "Berg" and
        ' "Adler" are listed as "Adler", "Berg".
        _References.Clear()
        Dim refs As List(Of ItemReference)
        Select Case _Type
            Case BusinessObjectTypes.Contact
                refs = DataInterface.Data.DB_Contacts.GetReferences()
            Case BusinessObjectTypes.Location
                refs = DataInterface.Data.DB_Locations.GetReferences()
            Case Else
                refs = DataInterface.Data.DB_Employees.GetReferences()
        End Select
        For Each r In refs.OrderBy(Function(x) x.RefName)
            _References.Add(r)
        Next
        ' After each reload, including after a save or delete, the editor starts on a new object.
        SelectedReference = Nothing
    End Sub

    Private Function GetObject(id As String) As ISavable
        Select Case _Type
            Case BusinessObjectTypes.Contact
                Return DataInterface.Data.DB_Contacts.GetSingle(id)
            Case BusinessObjectTypes.Location
                Return DataInterface.Data.DB_Locations.GetSingle(id)
            Case Else
                Return DataInterface.Data.DB_Employees.GetSingle(id)
        End Select
    End Function

    ''' <summary>
    ''' An object without its name is refused with the business module's message.
    ''' </summary>
    Private Sub SaveObject()
        ' missing stays Nothing unless a required name is blank; saved stays False both then and
        ' when the store refuses.
        Dim strings = A.AppState.GetAPP_Settings.Strings
        Dim missing As String = Nothing
        Dim saved As Boolean
        Select Case _Type
            Case BusinessObjectTypes.Contact
                Dim ct As AxContact = DirectCast(_Editor, BusinessUC_ContactEdit_ViewModel).CtEdit
                ' Whitespace-only counts as empty, so "  " as company name is refused.
                If String.IsNullOrWhiteSpace(ct.CompanyName) Then missing = strings.Dialog_BusinessModule_CompanyNameEmpty Else saved = DataInterface.Data.DB_Contacts.Add(ct, True)
            Case BusinessObjectTypes.Location
                Dim loc As AxLocation = DirectCast(_Editor, BusinessUC_LocationEdit_ViewModel).LocEdit
                If String.IsNullOrWhiteSpace(loc.Name) Then missing = strings.Dialog_BusinessModule_NameEmpty Else saved = DataInterface.Data.DB_Locations.Add(loc, True)
            Case Else
                Dim emp As AxEmployee = DirectCast(_Editor, BusinessUC_EmployeeEdit_ViewModel).EmpEdit
                ' An employee is refused only when both names are blank; a first name alone or a
                ' last name alone is enough.
                If String.IsNullOrWhiteSpace(emp.FirstName) AndAlso String.IsNullOrWhiteSpace(emp.LastName) Then
                    missing = strings.Dialog_BusinessModule_FirstLastNamesEmpty
                Else
                    ' A returned object counts as success; Nothing means the store refused it.
                    saved = DataInterface.Data.AddAxEmployee(emp, True) IsNot Nothing
                End If
        End Select
        ' A missing name is reported before a store failure; both keep the editor's contents so
        ' the user can correct and save again.
        If missing IsNot Nothing Then
            Dim Wnd As New Wnd_MsgBox(missing, MbButtons.OK, My.Application.MainWindow)
            Wnd.ShowDialog()
        ElseIf Not saved Then
            Dim Wnd As New Wnd_MsgBox(strings.Message_DatabaseUpdateFailed, MbButtons.OK, My.Application.MainWindow)
            Wnd.ShowDialog()
        Else
            ' Reloading clears the selection, so after a successful save the editor shows a new
            ' object.
            UpdatePage()
        End If
    End Sub

    Private Sub DeleteObject()
        Dim Wnd As New Wnd_MsgBox(A.AppState.GetAPP_Settings.Strings.Dialog_DeleteItem, MbButtons.YesNo, My.Application.MainWindow)
        Wnd.ShowDialog()
        ' Any result other than Yes leaves everything unchanged.
        If Wnd.Result <> MbResult.Yes Then Return
        ' For employees this object is not used; the employee view models are searched by ID
        ' instead, and nothing is removed when none matches.
        Dim item As ISavable = GetObject(SelectedReference.ID)
        Select Case _Type
            Case BusinessObjectTypes.Contact
                DataInterface.Data.DB_Contacts.Delete(DirectCast(item, AxContact))
            Case BusinessObjectTypes.Location
                DataInterface.Data.DB_Locations.Delete(DirectCast(item, AxLocation))
            Case Else
                Dim vm = DataInterface.Data.Employees.FirstOrDefault(Function(e) e.ID = SelectedReference.ID)
                If vm IsNot Nothing Then DataInterface.Data.RemoveAxEmployee(vm)
        End Select
        ' The page reloads whether or not anything was deleted.
        UpdatePage()
    End Sub
End Class
