''' <summary>
''' One registered project as the project selection page lists it. Its folder is Path + Name.
''' </summary>
Public Class AxProject_ViewModel
    Inherits SelectableObject_ViewModel

    ''' <summary>
    ''' Current compares this exact instance with the manager's MyProject by reference, so another
    ''' AxProject object holding the same data does not count as current.
    ''' </summary>
    Private ReadOnly _AxProject As AxProject
    Private ReadOnly _Manager As ProjectManager
    ''' <summary>
    ''' Starts False and becomes True in LoadDataObject; nothing here sets it back.
    ''' </summary>
    Private _DataObjectLoaded As Boolean

    Public ReadOnly Property AxProject As AxProject
        Get
            Return _AxProject
        End Get
    End Property
    Public ReadOnly Property ProjectPath As String
        Get
            ' Path and Name are joined with no separator, so Path must already end with one: Path
            ' "C:\Projects\" and Name "Dive1" give "C:\Projects\Dive1".
            Return _AxProject.Path & _AxProject.Name
        End Get
    End Property
    Public ReadOnly Property ValidPath As Boolean
        Get
            ' The file system is asked on every read, so the value follows a folder that is moved
            ' or deleted while the page is open.
            Return IO.Directory.Exists(ProjectPath)
        End Get
    End Property
    Public ReadOnly Property Current As Boolean
        Get
            Return _Manager.MyProject Is _AxProject
        End Get
    End Property
    Public ReadOnly Property DataObjectLoaded As Boolean
        Get
            Return _DataObjectLoaded
        End Get
    End Property
    Public ReadOnly Property RefName As String
        Get
            Return _AxProject.RefName
        End Get
    End Property
    Public ReadOnly Property RefText1 As String
        Get
            Return _AxProject.RefText1
        End Get
    End Property
    Public ReadOnly Property RefTimeStamp As Date
        Get
            Return _AxProject.RefTimeStamp
        End Get
    End Property
    Public ReadOnly Property DateCreatedStr As String
        Get
            Return _AxProject.RefText2
        End Get
    End Property

    Public Sub New(p As AxProject, manager As ProjectManager)
        _AxProject = p
        _Manager = manager
    End Sub

    ''' <summary>
    ''' Tells the page's bindings about the project's description once it is selected.
    ''' </summary>
    Friend Sub LoadDataObject()
        _DataObjectLoaded = True
        NotifyPropertyChanged(NameOf(DataObjectLoaded))
        ' Raising AxProject makes bindings that reach through the project read its fields again.
        NotifyPropertyChanged(NameOf(AxProject))
    End Sub

    Friend Sub SetProjectAsCurrent()
        _Manager.SetCurrent(Me)
        ' RefTimeStamp is raised after the manager's SetCurrent, so bindings read the value as it
        ' stands once that call has run.
        NotifyPropertyChanged(NameOf(RefTimeStamp))
    End Sub
End Class
