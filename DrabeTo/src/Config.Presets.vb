Imports System.Xml
Imports System.Collections.ObjectModel
Imports DecoLibrary

''' <summary>
''' The presets of the options page (default project, default planning and planning templates)
''' and the names other files use for saving the settings.
''' </summary>
Partial Public Class Config

    Private Const DefaultProjectFileName As String = "DefaultProject.xml"
    Private Const DefaultProjectNode As String = "DefaultProject"
    Private _defaultProject As DiveProject

    ''' <summary>
    ''' The project description a new project starts from, kept beside the configuration file.
    ''' </summary>
    Public ReadOnly Property DefaultProject As DiveProject
        Get
            If _defaultProject Is Nothing Then
                Dim path = DataDirectoryPath & DefaultProjectFileName
                If IO.File.Exists(path) Then
                    Try
                        Dim doc As New XmlDocument
                        doc.Load(path)
                        _defaultProject = New DiveProject(doc.DocumentElement)
                        If _defaultProject.XmlLoadingFailed Then _defaultProject = Nothing
                    Catch exc As Exception
                        _defaultProject = Nothing
                    End Try
                End If
                If _defaultProject Is Nothing Then _defaultProject = New DiveProject(DefaultProjectNode)
            End If
            Return _defaultProject
        End Get
    End Property

    Public ReadOnly Property DefaultPlanning As PlanningTemplate
        Get
            Return DefaultPlanning_NAS
        End Get
    End Property

    Public ReadOnly Property PlanningTemplates As ObservableCollection(Of PlanningTemplate)
        Get
            Return PlanningTemplates_NAS
        End Get
    End Property

    ''' <summary>
    ''' Same as SaveConfiguration.
    ''' </summary>
    Friend Sub Save(Optional override As Boolean = False)
        SaveConfiguration(override)
    End Sub

    ''' <summary>
    ''' Writes the default project and the configuration (with the planning presets), changed or not.
    ''' </summary>
    Friend Sub SavePresets()
        If _defaultProject IsNot Nothing Then
            Dim doc As New XmlDocument
            doc.AppendChild(_defaultProject.CreateXmlNode(doc, DefaultProjectNode))
            My.Computer.FileSystem.CreateDirectory(DataDirectoryPath)
            doc.Save(DataDirectoryPath & DefaultProjectFileName)
        End If
        SaveConfiguration(True)
    End Sub

End Class
