Imports System.Windows.Input
Imports DataStorageLibrary

''' <summary>
''' One stored revision of an archived dive. The dive itself is read from the store only when
''' Data is first asked for, and again after Refresh.
''' </summary>
Public Class ArchivedDive_Revision_ViewModel
    Inherits SelectableObject_ViewModel

    Private ReadOnly _parent As ArchivedDive_ViewModel
    Private ReadOnly _db As IData_AxDives
    Private ReadOnly _createDiveChart As Boolean
    Private _data As AxDive

    Public ReadOnly Property DataID As String
    Public ReadOnly Property Index As Integer
    Public ReadOnly Property RefName As String
    Public ReadOnly Property RefTimeStamp As Date

    Public Sub New(r As ItemReference, index As Integer, parent As ArchivedDive_ViewModel, createdivechart As Boolean, db As IData_AxDives)
        DataID = r.ID
        RefName = r.RefName
        RefTimeStamp = r.RefTimeStamp
        Me.Index = index
        _parent = parent
        _createDiveChart = createdivechart
        _db = db
    End Sub

    Public Sub New(d As AxDive, index As Integer, parent As ArchivedDive_ViewModel, createdivechart As Boolean, db As IData_AxDives)
        Me.New(New ItemReference With {.ID = d.ID, .RefName = d.RefName, .RefTimeStamp = d.RefTimeStamp}, index, parent, createdivechart, db)
        _data = d
    End Sub

    Public ReadOnly Property RevisionNumber As Integer
        Get
            Return Index + 1
        End Get
    End Property

    Public ReadOnly Property Data As AxDive
        Get
            If _data Is Nothing Then LoadData()
            Return _data
        End Get
    End Property

    Public ReadOnly Property UpdateCommand As ICommand = New SimpleCommand(Sub() _parent.Update(Me))
    Public ReadOnly Property DeleteCommand As ICommand = New SimpleCommand(Sub() _parent.Delete(Me))
    ''' <summary>
    ''' Writes the dive log PDF of this revision; the planning series are drawn when the archive
    ''' was opened to create dive charts.
    ''' </summary>
    Public ReadOnly Property DiveLogCommand As ICommand = New SimpleCommand(Sub() AxDiveLog.CreatePDF(Data, _parent.Revisions.Count - 1, _createDiveChart, _createDiveChart, _createDiveChart))

    Friend Sub LoadData()
        _data = _db.GetSingle(DataID)
        NotifyPropertyChanged(NameOf(Data))
    End Sub

    Friend Sub Refresh()
        LoadData()
    End Sub

    Friend Sub Clear()
        _data = Nothing
        NotifyPropertyChanged(NameOf(Data))
    End Sub
End Class
