Imports System.Windows.Input

''' <summary>
''' The statistics page of the dive menu (view StatsUC_View2): exports one row per archived dive
''' of the current project (its latest revision) to an Excel workbook the user saves.
''' </summary>
Public Class DivePage_Stats_ViewModel
    Inherits AxPageVM

    Public Overrides ReadOnly Property PageName As String
        Get
            Return A.AppState.GetAPP_Settings.Strings.Dive_StatisticalReports_Pagename
        End Get
    End Property

    Public ReadOnly Property ExportCommand As ICommand = New SimpleCommand(Sub() Export())

    Public Sub New(menu As AxMenuVM)
        MyBase.New(menu)
    End Sub

    Private Sub Export()
        Dim prj As AxProject = A.AppState.GetProject.MyProject
        If prj Is Nothing Then Return
        Dim sfd As New Microsoft.Win32.SaveFileDialog With {.DefaultExt = ".xlsx", .AddExtension = True}
        If sfd.ShowDialog() <> True Then Return
        Dim folder As String = DivePage_ArchivedDives_ViewModel.ArchivePath()
        Dim dives As New List(Of AxDive)
        For Each qr As AxDiveQuickRef In New XmlFile_AxDivesQuickRef(folder, prj.DiveProject.ProjectID).GetObjects()
            Dim archived As New ArchivedDive_ViewModel(qr, folder, False)
            archived.Refresh_FullDive()
            If archived.LatestRevision IsNot Nothing AndAlso archived.LatestRevision.Data IsNot Nothing Then
                dives.Add(archived.LatestRevision.Data)
            End If
        Next
        StatsReport2.Export(dives, sfd.FileName)
    End Sub

End Class
