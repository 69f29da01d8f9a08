Imports System.Xml
Imports DataStorageLibrary
Imports DrabeTo

''' <summary>
''' A fresh data folder for one test.
''' </summary>
Public Class DataFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "drabeto-data-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path, True)
    End Sub
End Class

''' <summary>
''' The locations store: a location saved, listed by reference, read back by another store on the
''' same folder, updated and deleted; and the cases the store checks.
''' </summary>
Public Class LocationStoreTests

    <Fact>
    Public Sub ALocationIsSavedListedUpdatedAndDeleted()
        Using folder As New DataFolder
            Dim loc As New AxLocation With {.Name = "North quay", .Address = "Quay 1", .City = "Brest", .Latitude = "48.38"}
            Assert.True(New XmlFile_AxLocations(folder.Path).Add(loc, False))

            Dim store As New XmlFile_AxLocations(folder.Path)
            Dim r = Assert.Single(store.GetReferences())
            Assert.Equal(loc.ID, r.ID)
            Assert.Equal("North quay", r.RefName)
            Assert.Equal("Quay 1", r.RefText1)
            Dim back As AxLocation = store.GetSingle(loc.ID)
            Assert.Equal("Brest", back.City)
            Assert.Equal("48.38", back.Latitude)

            back.Name = "South quay"
            Assert.True(store.Update(back))
            Assert.Equal("South quay", New XmlFile_AxLocations(folder.Path).GetSingle(loc.ID).Name)

            Assert.True(store.Delete(back))
            Assert.Empty(store.GetReferences())
        End Using
    End Sub

    <Fact>
    Public Sub AnExistingIDIsReplacedOnlyWhenAsked()
        Using folder As New DataFolder
            Dim store As New XmlFile_AxLocations(folder.Path)
            Dim loc As New AxLocation With {.Name = "North quay"}
            store.Add(loc, False)
            Dim other As New AxLocation With {.ID = loc.ID, .Name = "Other"}
            Assert.False(store.Add(other, False))
            Assert.Equal("North quay", store.GetSingle(loc.ID).Name)
            Assert.True(store.Add(other, True))
            Assert.Equal("Other", Assert.Single(store.GetReferences()).RefName)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownIDOrAMissingFileChangesNothing()
        Using folder As New DataFolder
            Dim store As New XmlFile_AxLocations(folder.Path)
            Assert.Empty(store.GetReferences())
            Assert.Null(store.GetSingle(Guid.NewGuid().ToString()))
            Dim unknown As New AxLocation With {.Name = "Nowhere"}
            Assert.False(store.Update(unknown))
            Assert.False(store.Delete(unknown))
            Assert.Empty(Directory.GetFiles(folder.Path))
        End Using
    End Sub

    <Fact>
    Public Sub ALocationWithoutIDIsNotListed()
        Using folder As New DataFolder
            Dim store As New XmlFile_AxLocations(folder.Path)
            store.Add(New AxLocation With {.Name = "Kept"}, False)
            Dim file As String = Directory.GetFiles(folder.Path).Single()
            Dim doc As New XmlDocument()
            doc.Load(file)
            Dim kept As XmlNode = doc.SelectSingleNode("//" & DataFiles.AxLocations_NodeName)
            Dim copy As XmlNode = kept.CloneNode(True)
            copy.Item("ID").InnerText = ""
            kept.ParentNode.AppendChild(copy)
            doc.Save(file)
            Assert.Equal("Kept", Assert.Single(store.GetReferences()).RefName)
        End Using
    End Sub
End Class

''' <summary>
''' The description a project gives its dives, saved inside the project's entry and read back.
''' (The project entry itself formats its dates through Config, which needs WPF.)
''' </summary>
Public Class DiveProjectTests

    <Fact>
    Public Sub AProjectDescriptionIsSavedAndReadBack()
        Dim p As New DiveProject("p1") With {.TasksDescription = "Inspection", .Checklists = True, .Checklist_Name1 = "Bell",
            .MyCompany = New AxContact With {.CompanyName = "Subsea Works"}, .Client = New Contact With {.LastName = "Port"},
            .Location = New Location With {.Name = "North quay"}}
        p.DivingTypes.AddRange({"Surface supplied", "Scuba"})
        Dim doc As New XmlDocument()
        Dim back As New DiveProject(p.CreateXmlNode(doc, "DiveProject"))

        Assert.False(back.XmlLoadingFailed)
        Assert.Equal("p1", back.ProjectID)
        Assert.Equal("Inspection", back.TasksDescription)
        Assert.True(back.Checklists)
        Assert.Equal("Bell", back.Checklist_Name1)
        Assert.Equal("Subsea Works", back.MyCompany.CompanyName)
        Assert.Equal("Port", back.Client.LastName)
        Assert.Equal("North quay", back.Location.Name)
        Assert.Equal({"Surface supplied", "Scuba"}, back.DivingTypes)
        Assert.True(back.CheckValidProject)

        ' The project page's two editors each take over their own part.
        Dim other As New DiveProject("p2")
        other.UpdateDive(back)
        Assert.Equal("Bell", other.Checklist_Name1)
        Assert.Null(other.MyCompany)
        other.UpdateProject(back)
        Assert.Equal("Subsea Works", other.MyCompany.CompanyName)

        Assert.True(New DiveProject(doc.CreateElement("DiveProject")).XmlLoadingFailed)
    End Sub
End Class

''' <summary>
''' The contacts store: a company saved, listed and read back, and the first contact.
''' </summary>
Public Class ContactStoreTests

    <Fact>
    Public Sub AContactIsSavedAndReadBack()
        Using folder As New DataFolder
            Dim store As New XmlFile_AxContacts(folder.Path)
            Assert.Null(store.GetFirst())
            Dim ct As New AxContact With {.CompanyName = "Subsea Works", .FirstName = "Ann", .LastName = "Lee", .PicturePath = "logo.png"}
            Assert.True(store.Add(ct, False))

            Dim r = Assert.Single(New XmlFile_AxContacts(folder.Path).GetReferences())
            Assert.Equal("Subsea Works", r.RefName)
            Assert.Equal("Ann Lee", r.RefText1)
            Assert.Equal("logo.png", store.GetFirst().PicturePath)
            Assert.True(store.Delete(ct))
            Assert.Null(store.GetSingle(ct.ID))
        End Using
    End Sub
End Class

''' <summary>
''' An employee exported with his dives to a zip and imported into an empty folder. Employee.vb
''' writes and reads its elements under blank names, so both stop there, with the exceptions and
''' results the code gives. The hidden table holds placeholder names (HiddenTable).
''' </summary>
Public Class EmployeeExportTests

    Private Shared ReadOnly Methods As Reflection.MethodInfo() = GetType(Data_AxEmployeesExportImport).GetMethods(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)

    Public Sub New()
        HiddenTable.Fill()
    End Sub

    <Fact>
    Public Sub AnEmployeeIsNotStored()
        Using folder As New DataFolder
            Dim store As New XmlFile_AxEmployees(folder.Path)
            Assert.Throws(Of ArgumentException)(Sub() store.Add(New AxEmployee With {.FirstName = "Ann"}, False))
            Assert.Empty(store.GetReferences())
        End Using
    End Sub

    <Fact>
    Public Sub TheExportStopsAtTheEmployeesElements()
        Using folder As New DataFolder
            Dim emp As New AxEmployee With {.FirstName = "Ann"}
            Dim vm As New AxEmployee_ViewModel(emp, New XmlFile_AxEmployees(folder.Path))
            Dim export = Methods.Single(Function(m) m.Name = "Export" AndAlso m.GetParameters().Length = 3)
            ' The export's working folder goes beside the zip: both stay inside the data folder.
            Dim zip As String = Directory.CreateDirectory(folder.Path & "out").FullName & IO.Path.DirectorySeparatorChar & "employee.zip"
            Dim ex = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() export.Invoke(Nothing, {zip, vm, New DataInterface_ArchivedDives(emp.ID, False)}))
            Assert.IsType(Of ArgumentException)(ex.InnerException)
            Assert.False(File.Exists(zip))
        End Using
    End Sub

    <Fact>
    Public Sub AnImportedEmployeeIsNotRead()
        Using folder As New DataFolder
            ' The zip the export would make: the employee's file with his element.
            Dim content As String = Directory.CreateDirectory(folder.Path & "content").FullName
            Dim doc As New XmlDocument()
            doc.AppendChild(doc.CreateElement(SqlStrings.ExportNodeSubfolderBasedDataRoot))
            XmlUtilities.AppendChild(doc, doc.DocumentElement.AppendChild(doc.CreateElement(SqlStrings.AxEmployeeDocElement)), Guid.NewGuid().ToString(), NameOf(AxEmployee.ID))
            doc.Save(content & SqlStrings.EmployeeXmlFilename)
            Dim zip As String = Directory.CreateDirectory(folder.Path & "out").FullName & IO.Path.DirectorySeparatorChar & "employee.zip"
            IO.Compression.ZipFile.CreateFromDirectory(content, zip)

            Dim import = Methods.Single(Function(m) m.Name = "Import" AndAlso m.GetParameters().Length = 1)
            Assert.Null(import.Invoke(Nothing, {zip}))

            ' A file that is no archive imports nothing and leaves no working folder behind.
            Dim notzip As String = Path.Combine(Path.GetDirectoryName(zip), "notes.zip")
            File.WriteAllText(notzip, "not an archive")
            Dim folders = Directory.GetDirectories(folder.Path)
            Assert.Null(import.Invoke(Nothing, {notzip}))
            Assert.Equal(folders, Directory.GetDirectories(folder.Path))
        End Using
    End Sub
End Class

''' <summary>
''' Tests that open the program's data as the start does (DataInterface, A.AppState).
''' </summary>
Public Class ProgramData
    ''' <summary>
    ''' Opens the stores on the folder, with settings pointing there. Config's constructor needs
    ''' WPF, so the settings are an uninitialized Config.
    ''' </summary>
    Public Shared Function Open(folder As DataFolder) As DataInterface
        If A.AppState.GetAPP_Settings Is Nothing Then A.AppState.Settings = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Config)), Config)
        A.AppState.Settings.ProjectRootPath = folder.Path
        A.AppState.Settings.LogExportPath = folder.Path
        Return DataInterface.Initialize(folder.Path)
    End Function
End Class

''' <summary>
''' The project registry: a first project made at start, a project registered with its folders,
''' made current and found current at the next start, and removed.
''' </summary>
Public Class ProjectStoreTests

    <Fact>
    Public Sub AProjectIsRegisteredMadeCurrentAndRemoved()
        Using folder As New DataFolder
            Dim manager = ProgramData.Open(folder).Projects
            Dim first As AxProject = Assert.Single(manager.Projects).AxProject
            Assert.Same(first, manager.MyProject)

            ' A new project copies the current one's description.
            first.DiveProject.TasksDescription = "Inspection"
            Dim p As New AxProject("Pipeline", folder.Path, True)
            Dim vm = manager.AddProject(p, True)
            Assert.True(vm.ValidPath)
            Assert.True(Directory.Exists(folder.Path & "Pipeline" & Globals.LogFolderSuffix))
            Assert.False(vm.Current)

            Dim back As AxProject = New XmlFile_AxProjects(folder.Path).GetSingle(p.ID)
            Assert.Equal("Pipeline", back.Name)
            Assert.Equal(folder.Path, back.Path)
            Assert.Equal(p.ID, back.DiveProject.ProjectID)
            Assert.Equal("Inspection", back.DiveProject.TasksDescription)

            vm.SetProjectAsCurrent()
            Assert.Same(p, A.AppState.GetProject.MyProject)
            Assert.True(vm.Current)
            Assert.Equal(p.ID, ProgramData.Open(folder).Projects.MyProject.ID)

            Assert.True(A.AppState.GetProject.RemoveProject(first))
            Assert.Equal({p.ID}, New XmlFile_AxProjects(folder.Path).GetReferences().Select(Function(r) r.ID))
            Assert.False(A.AppState.GetProject.RemoveProject(first))
        End Using
    End Sub

    <Fact>
    Public Sub AProjectWithoutItsDescriptionGetsOne()
        Using folder As New DataFolder
            ProgramData.Open(folder)
            Dim file As String = Directory.GetFiles(folder.Path, "*.xml").Single()
            Dim doc As New XmlDocument()
            doc.Load(file)
            Dim entry As XmlNode = doc.SelectSingleNode("//" & xName.OrgProjectNode)
            entry.RemoveChild(entry.Item(NameOf(DiveProject)))
            doc.Save(file)

            Dim p = ProgramData.Open(folder).Projects.MyProject
            Assert.Equal(p.ID, p.DiveProject.ProjectID)
        End Using
    End Sub
End Class
