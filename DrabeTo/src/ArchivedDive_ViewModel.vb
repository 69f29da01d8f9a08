' Wraps one archived dive: a header summary record plus a list of revision view models read from a
' per-dive XML file. The refresh methods merge the references stored in that file into the list by
' ID, so entries already loaded are not duplicated. AddRevision, Update and Delete write to the
' dive store first, then bring the header and the diver's and project's quick-reference lists in
' line with it. A failed store write shows a modal message box, but the steps after it still run.
' After each change to the list, the count text and LatestRevision are recomputed and announced.
Imports System.Collections.ObjectModel
Imports DataStorageLibrary
Imports DecoLibrary

Public Class ArchivedDive_ViewModel
	Inherits SelectableObject_ViewModel

#Region " Properties "
	Private _DBdives As IData_AxDives
	Private _DBdivesquickref_diver As IData_AxDivesQuickRef
	Private _DBdivesquickref_proj As IData_AxDivesQuickRef
	Private _dbPath As String
	Private _createDiveChart As String
	''' <summary>
	''' Kept in insertion order; each revision gets its index at creation (Revisions.Count at that
	''' moment), so the last entry is the one treated as latest.
	''' </summary>
	Private _Revisions As New List(Of ArchivedDive_Revision_ViewModel)
	''' <summary>
	''' Count text for display; it starts as ShA.NA and goes back to it whenever the list becomes
	''' empty.
	''' </summary>
	Private _revisionsCountStr As String = ShA.NA

	Private _Header As AxDiveQuickRef
	Public ReadOnly Property Header As AxDiveQuickRef
		Get
			Return _Header
		End Get
	End Property

	Public ReadOnly Property HeaderDateStr As String
		Get
			Return StringUtilities.DateTimeTS(Header.RefTimeStamp, True, My.Settings.DateFormat, My.Settings.TimeFormat, True)
		End Get
	End Property

	Public ReadOnly Property Revisions As ReadOnlyCollection(Of ArchivedDive_Revision_ViewModel)
		Get
			Return _Revisions.AsReadOnly
		End Get
	End Property
	''' <summary>
	''' Returns Nothing when no revisions are loaded.
	''' </summary>
	Public ReadOnly Property LatestRevision As ArchivedDive_Revision_ViewModel
		Get
			If Revisions.Count > 0 Then
				Return Revisions.Last
			End If
			Return Nothing
		End Get
	End Property
	Public ReadOnly Property RevisionsCountStr As String
		Get
			Return _revisionsCountStr
		End Get
	End Property

	Private _isLoading As Boolean
	Public ReadOnly Property Loading As Boolean
		Get
			Return _isLoading
		End Get
	End Property
#End Region

#Region " Constructor "
	Public Sub New(d As AxDiveQuickRef, path As String, createdivechart As Boolean)
		_Header = d
		_dbPath = path
		_createDiveChart = createdivechart

		' The file name is the database path, the header ID and the storage extension joined with
		' no separator, so _dbPath must already end with one; with "C:\db\" and ID 42 the name
		' starts "C:\db\42".
		_DBdives = New XmlFile_AxDives(String.Concat(_dbPath, Header.ID, XmlFileStorage.Extension), Header.ID)
	End Sub
#End Region

#Region " Public Methods "

	Friend Sub Refresh_FullDive()
		_isLoading = True
		NotifyPropertyChanged(NameOf(Loading))

		' Merge step: each stored reference is compared by ID against every loaded revision, and
		' only unmatched references are appended. Repeated calls therefore add only newly stored
		' revisions.
		Dim refs = _DBdives.GetReferences()
		For Each r In refs
			Dim contained = False
			For Each revision In Revisions
				If r.ID = revision.DataID Then
					contained = True
					Exit For
				End If
			Next
			If Not contained Then
				' The index passed is the count before adding, so two new references on an empty
				' list get indexes 0 and 1.
				_Revisions.Add(New ArchivedDive_Revision_ViewModel(r, Revisions.Count, Me, _createDiveChart, _DBdives))
			End If
		Next

		If Revisions.Count > 0 Then
			_revisionsCountStr = Revisions.Count.ToString
		Else
			_revisionsCountStr = ShA.NA
		End If

		' Loading is cleared only after the list and the count text are final, so bindings never
		' see a half-built list as finished.
		_isLoading = False
		NotifyPropertyChanged(NameOf(Loading))
		NotifyPropertyChanged("RevisionsCount")
		NotifyPropertyChanged(NameOf(LatestRevision))
		NotifyPropertyChanged(NameOf(RevisionsCountStr))
	End Sub
	Friend Sub Refresh_LastRevision()
		_isLoading = True
		NotifyPropertyChanged(NameOf(Loading))

		Dim refs = _DBdives.GetReferences()
		For Each r In refs
			Dim contained = False
			For Each revision In Revisions
				If r.ID = revision.DataID Then
					contained = True
					Exit For
				End If
			Next
			If Not contained Then
				_Revisions.Add(New ArchivedDive_Revision_ViewModel(r, Revisions.Count, Me, _createDiveChart, _DBdives))
			End If
		Next

		' Only the last revision is refreshed; earlier entries keep the state they already had.
		If Revisions.Count > 0 Then
			Revisions.Last.Refresh()
		End If

		If Revisions.Count > 0 Then
			_revisionsCountStr = Revisions.Count.ToString
		Else
			_revisionsCountStr = ShA.NA
		End If

		_isLoading = False
		NotifyPropertyChanged(NameOf(Loading))
		NotifyPropertyChanged("RevisionsCount")
		NotifyPropertyChanged(NameOf(LatestRevision))
		NotifyPropertyChanged(NameOf(RevisionsCountStr))
	End Sub

	Friend Function AddRevision(d As AxDive, updateheader As Boolean) As ArchivedDive_Revision_ViewModel
		If d Is Nothing Then
			Return Nothing
		End If

		' Even if saving fails, the header, the quick-reference lists and the in-memory revision
		' list are still updated below.
		If Not _DBdives.Add(d, updateheader) Then
			Dim msgbox As New Wnd_MsgBox(My.Settings.Strings.Message_DatabaseUpdateFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If
		Header.Update(d)
		NotifyPropertyChanged(NameOf(HeaderDateStr))

		' Both quick-reference stores are created on first use from this dive's diver and project
		' IDs and are kept for the lifetime of this object.
		If _DBdivesquickref_diver Is Nothing Then _DBdivesquickref_diver = New XmlFile_AxDivesQuickRef(_dbPath, d.Diver.ID)
		If Not _DBdivesquickref_diver.Add(Header, True) Then
			Dim msgbox As New Wnd_MsgBox(My.Resources.Message_UpdateDiverDivesListFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If
		If _DBdivesquickref_proj Is Nothing Then _DBdivesquickref_proj = New XmlFile_AxDivesQuickRef(_dbPath, d.Project.ProjectID)
		If Not _DBdivesquickref_proj.Add(Header, True) Then
			Dim msgbox As New Wnd_MsgBox(My.Resources.Message_UpdateProjectDivesListFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If

		' The revision is built from the dive passed in, not re-read from the store.
		Dim r As New ArchivedDive_Revision_ViewModel(d, Revisions.Count, Me, _createDiveChart, _DBdives)
		_Revisions.Add(r)
		If Revisions.Count > 0 Then
			_revisionsCountStr = Revisions.Count.ToString
		Else
			_revisionsCountStr = ShA.NA
		End If
		NotifyPropertyChanged("RevisionsCount")
		NotifyPropertyChanged(NameOf(LatestRevision))
		NotifyPropertyChanged(NameOf(RevisionsCountStr))

		Return r
	End Function
	Friend Sub Update(r As ArchivedDive_Revision_ViewModel)
		' Only a revision with data that belongs to this dive's list is written.
		If r.Data Is Nothing Then Return
		If Not Revisions.Contains(r) Then Return

		'Update the dive
		If Not _DBdives.Update(r.Data) Then
			Dim msgbox As New Wnd_MsgBox(My.Settings.Strings.Message_DatabaseUpdateFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If

		'Update the header and the relative lists
		Header.Update(r.Data)
		NotifyPropertyChanged(NameOf(HeaderDateStr))

		' Update is used here rather than Add, because the header is expected to be listed
		' already.
		If _DBdivesquickref_diver Is Nothing Then _DBdivesquickref_diver = New XmlFile_AxDivesQuickRef(_dbPath, r.Data.Diver.ID)
		If Not _DBdivesquickref_diver.Update(Header) Then
			Dim msgbox As New Wnd_MsgBox(My.Resources.Message_UpdateDiverDivesListFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If
		If _DBdivesquickref_proj Is Nothing Then _DBdivesquickref_proj = New XmlFile_AxDivesQuickRef(_dbPath, r.Data.Project.ProjectID)
		If Not _DBdivesquickref_proj.Update(Header) Then
			Dim msgbox As New Wnd_MsgBox(My.Resources.Message_UpdateProjectDivesListFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If
	End Sub
	''' <summary>
	''' Syncs the header and both quick-reference lists from the latest revision without writing the
	''' dive itself; the quick-reference results are not checked and no message is shown.
	''' </summary>
	Friend Sub UpdateLatest()
		If LatestRevision Is Nothing Then Return
		If LatestRevision.Data Is Nothing Then Return
		If Not Revisions.Contains(LatestRevision) Then Return

		Header.Update(LatestRevision.Data)
		NotifyPropertyChanged(NameOf(HeaderDateStr))

		If _DBdivesquickref_diver Is Nothing Then _DBdivesquickref_diver = New XmlFile_AxDivesQuickRef(_dbPath, LatestRevision.Data.Diver.ID)
		_DBdivesquickref_diver.Update(Header)
		If _DBdivesquickref_proj Is Nothing Then _DBdivesquickref_proj = New XmlFile_AxDivesQuickRef(_dbPath, LatestRevision.Data.Project.ProjectID)
		_DBdivesquickref_proj.Update(Header)
	End Sub
	Friend Sub Delete(r As ArchivedDive_Revision_ViewModel)
		If r.Data Is Nothing Then Return
		If Not Revisions.Contains(r) Then Return

		'Delete the dive
		If Not _DBdives.Delete(r.Data) Then
			Dim msgbox As New Wnd_MsgBox(My.Settings.Strings.Message_DatabaseUpdateFailed, MbButtons.OK, My.Application.MainWindow, False)
			msgbox.ShowDialog()
		End If

		' The revision is cleared and removed from memory even when the store delete failed.
		r.Clear()
		_Revisions.Remove(r)
		If Revisions.Count > 0 Then
			_revisionsCountStr = Revisions.Count.ToString
		Else
			_revisionsCountStr = ShA.NA
		End If
		NotifyPropertyChanged("RevisionsCount")
		NotifyPropertyChanged(NameOf(LatestRevision))
		NotifyPropertyChanged(NameOf(RevisionsCountStr))
	End Sub
	''' <summary>
	''' Works on memory only: each revision is cleared and the list emptied, with no call to the
	''' dive store.
	''' </summary>
	Friend Sub DeleteAll()
		For Each d In Revisions
			d.Clear()
		Next
		_Revisions.Clear()
		_revisionsCountStr = ShA.NA

		NotifyPropertyChanged("RevisionsCount")
		NotifyPropertyChanged(NameOf(LatestRevision))
		NotifyPropertyChanged(NameOf(RevisionsCountStr))
	End Sub

	' The names the employee export and import call.
	Friend Sub LoadHeaderAndLatestRevision()
		Refresh_LastRevision()
	End Sub
	Friend Sub LoadHeaderAndRevisions()
		Refresh_FullDive()
	End Sub
	''' <summary>
	''' Always appends a new revision through AddRevision; no existing entry is replaced.
	''' </summary>
	Friend Function UpdateRevision(d As AxDive, updateheader As Boolean) As ArchivedDive_Revision_ViewModel
		Return AddRevision(d, updateheader)
	End Function

#End Region

End Class
