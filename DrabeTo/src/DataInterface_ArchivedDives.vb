''' <summary>
''' The archived dives of one employee, read from his dive list in a data folder (the program's
''' own, or an extracted export).
''' </summary>
Public Class DataInterface_ArchivedDives
    Implements IDisposable

    Private ReadOnly _empID As String
    Private ReadOnly _rootPath As String
    Private ReadOnly _createCharts As Boolean
    Private ReadOnly _ArchivedDives As New List(Of ArchivedDive_ViewModel)

    Public ReadOnly Property ArchivedDives As IEnumerable(Of ArchivedDive_ViewModel)
        Get
            Return _ArchivedDives
        End Get
    End Property

    ''' <summary>
    ''' The dives in the program's data folder.
    ''' </summary>
    Public Sub New(empID As String, createcharts As Boolean)
        Me.New(empID, Nothing, createcharts)
    End Sub

    ''' <summary>
    ''' rootPath ends with a directory separator; Nothing means the program's data folder.
    ''' </summary>
    Public Sub New(empID As String, rootPath As String, createcharts As Boolean)
        _empID = empID
        _rootPath = rootPath
        _createCharts = createcharts
    End Sub

    Public Sub Load()
        Dim root As String = If(_rootPath, DivePage_ArchivedDives_ViewModel.ArchivePath())
        _ArchivedDives.Clear()
        For Each header In New XmlFile_AxDivesQuickRef(root, _empID).GetObjects()
            _ArchivedDives.Add(New ArchivedDive_ViewModel(header, root, _createCharts))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each d In _ArchivedDives
            d.DeleteAll()
        Next
        _ArchivedDives.Clear()
    End Sub
End Class
