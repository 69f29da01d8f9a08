Imports System.IO
Imports System.IO.Compression
Imports System.Windows
Imports System.Xml
Imports A


Public Class Data_AxEmployeesExportImport

#Region "Fields"
  Private Const FolderName As String = "DataExport"
  Private Const EmployeeFilename As String = "Employee"
  Private Const SubfolderDives As String = "Dives"
  Private Const SubfolderSingleDive As String = "Dives/Dive"

  Private Const SingleDiveFilename As String = "Dive"
#End Region

#Region "Constructors"
#End Region

#Region "Public Methods"
  Public Shared Sub Export(empVM As AxEmployee_ViewModel)

    Dim sfd As New Forms.SaveFileDialog()

    sfd.Filter = SqlStrings.ExportFileDialogFilter

    If sfd.ShowDialog() = Forms.DialogResult.OK Then
      Dim archivedDives As New DataInterface_ArchivedDives(empVM.ID, False)
      archivedDives.Load()

      Try

        If File.Exists(sfd.FileName) Then
          File.Delete(sfd.FileName)
        End If

        Export(sfd.FileName, empVM, archivedDives)
      Catch ex As Exception
        Dim msgbox As New Wnd_MsgBox(SqlStrings.MsgBoxText4, Application.Current.MainWindow, False)
        msgbox.ShowDialog()
      End Try

      archivedDives.Dispose()

    End If
  End Sub


  Private Shared Sub Export(filepath As String, empVM As AxEmployee_ViewModel, archivedDives As DataInterface_ArchivedDives)

    If empVM.AxEmployee IsNot Nothing Then

      ' First create the directory in the file system !!
      Dim guid As Guid = Guid.NewGuid()
      Dim dirpath As String = System.IO.Path.GetDirectoryName(filepath) + SqlStrings.FileSystemSeparator + guid.ToString()
      My.Computer.FileSystem.CreateDirectory(dirpath)

      ' Generate the base directory name
      Dim diverBaseDirFilepath As String = empVM.AxEmployee.ID + SqlStrings.FolderNameBaseDataDir

      ' Create the Employee xml file !!
      Dim employeeConfigDoc As XmlDocument = CreateXmlFile(dirpath + SqlStrings.EmployeeXmlFilename)
      If employeeConfigDoc IsNot Nothing AndAlso employeeConfigDoc.DocumentElement IsNot Nothing Then
        Dim xelement As XmlElement = empVM.AxEmployee.CreateXmlNode(employeeConfigDoc, SqlStrings.AxEmployeeDocElement)

        If xelement IsNot Nothing Then
          employeeConfigDoc.DocumentElement.AppendChild(xelement)
        End If

        Save(employeeConfigDoc, dirpath + SqlStrings.EmployeeXmlFilename)
      End If

      ' Copy the employee base data to the export folder
      Try
        File.Copy(DataInterface.DataRootPath + SqlStrings.DataFolderName + diverBaseDirFilepath, dirpath + SqlStrings.FileSystemSeparator + diverBaseDirFilepath, True)
      Catch ex As Exception

      End Try

      For Each archivedDive As ArchivedDive_ViewModel In archivedDives.ArchivedDives
        ' copy the base directory of each file too
        Try
          Dim sourceDirInfo As DirectoryInfo = New DirectoryInfo(DataInterface.DataRootPath + SqlStrings.DataFolderName + archivedDive.Header.ID)
          Dim targetDirPath As String = dirpath + SqlStrings.FileSystemSeparator + archivedDive.Header.ID
          My.Computer.FileSystem.CreateDirectory(targetDirPath)

          CopyDirectory(sourceDirInfo, targetDirPath)
        Catch ex As Exception
          ' There is not data associated with the dive and that is allright
        End Try
      Next

      ' Finish with archiving
      ZipFile.CreateFromDirectory(dirpath, filepath)

      ' Delete the temp directory
      Directory.Delete(dirpath, True)

    End If

  End Sub

  Private Shared Function CreateXmlFile(filepath As String) As XmlDocument

    Dim doc As New XmlDocument()
    Try
      Dim xmlRoot As XmlElement = doc.CreateElement(SqlStrings.ExportNodeSubfolderBasedDataRoot)
      doc.AppendChild(xmlRoot)

      Using fs As New FileStream(filepath, FileMode.Create)
        doc.Save(fs)
        fs.Close()
      End Using

      Return doc

    Catch ex As Exception

    End Try

    Return Nothing

  End Function

  Private Shared Sub Save(ByRef xmldoc As XmlDocument, filepath As String)
    ' Save the count back into the xml file.
    Using fs As New FileStream(filepath, FileMode.Create)
      xmldoc.Save(fs)
      fs.Close()
    End Using
  End Sub


  Public Shared Function Import() As AxEmployee_ViewModel

    Dim empViewModel As AxEmployee_ViewModel = Nothing

    Dim ofd As New Forms.OpenFileDialog()

    ofd.ValidateNames = True
    ofd.CheckFileExists = True
    ofd.CheckPathExists = True
    ofd.Filter = SqlStrings.ExportFileDialogFilter

    If ofd.ShowDialog() = Forms.DialogResult.OK Then
      empViewModel = Import(ofd.FileName)
    End If

    Return empViewModel

  End Function

  Private Shared Function Import(filepath As String) As AxEmployee_ViewModel
    ' First create the directory in the file system !!
    Dim guid As Guid = Guid.NewGuid()
    Dim dirpath As String = System.IO.Path.GetDirectoryName(filepath) + SqlStrings.FileSystemSeparator + guid.ToString()
    My.Computer.FileSystem.CreateDirectory(dirpath)

    Try
      ZipFile.ExtractToDirectory(filepath, dirpath)
    Catch ex As Exception
      Directory.Delete(dirpath, True)
      Return Nothing
    End Try

    Dim empImpXml As AxEmployee = ImportEmployeeXml(dirpath)

    Dim retMyAxEmployee As AxEmployee_ViewModel = Nothing
    If empImpXml IsNot Nothing Then

      For Each emp As AxEmployee_ViewModel In DataInterface.Data.Employees
        If emp.ID = empImpXml.ID Then
          retMyAxEmployee = emp
          Exit For
        End If
      Next

      If retMyAxEmployee Is Nothing Then
        ' Imported employee does not exist in *this* db and needs to create new Db entry !!
        retMyAxEmployee = ImportNewDive(dirpath, empImpXml)
      Else
        ' *this* employee exists; check revisions and add in new
        ImportExistingEmployee(dirpath, empImpXml, retMyAxEmployee)

      End If
    End If

    ' Delete the temp directory
    Directory.Delete(dirpath, True)


    Return retMyAxEmployee

  End Function


  Private Shared Function ImportEmployeeXml(targetdirpath As String) As AxEmployee

    Dim filepath As String = targetdirpath + SqlStrings.EmployeeXmlFilename

    Dim configFile As XmlDocument = OpenXmlFile(filepath)

    If configFile IsNot Nothing Then
      If configFile.DocumentElement IsNot Nothing Then
        Dim node As XmlNode = configFile.DocumentElement.SelectSingleNode(SqlStrings.AxEmployeeDocElement)

        If node IsNot Nothing Then
          Dim emp As New AxEmployee(node)

          If Not emp.XmlLoadingFailed Then
            Return emp
          End If

        End If
      End If
    End If

    Return Nothing

  End Function

  Private Shared Function IsInsideFolder(folderpath As String, candidate As String) As Boolean
    Dim baseFull As String = System.IO.Path.GetFullPath(folderpath)
    If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
      baseFull += System.IO.Path.DirectorySeparatorChar.ToString()
    End If
    Dim candidateFull As String = System.IO.Path.GetFullPath(candidate)
    Return candidateFull.Length > baseFull.Length AndAlso
      candidateFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
  End Function

  Private Shared Function OpenXmlFile(filepath As String) As XmlDocument
    Dim doc As New XmlDocument()
    doc.XmlResolver = Nothing

    Try
      Using fs As New FileStream(filepath, FileMode.Open)

        doc.Load(fs)
        fs.Close()
      End Using

      Return doc

    Catch ex As Exception

    End Try

    Return Nothing
  End Function


  Private Shared Function ImportNewDive(dirpath As String, emp As AxEmployee) As AxEmployee_ViewModel
    Dim retMyAxEmployee As AxEmployee_ViewModel = DataInterface.Data.AddAxEmployee(emp, True)

    If retMyAxEmployee IsNot Nothing Then
      Dim archivedDives As New DataInterface_ArchivedDives(emp.ID, dirpath + SqlStrings.FileSystemSeparator, False)
      archivedDives.Load()

      For Each archivedDive As ArchivedDive_ViewModel In archivedDives.ArchivedDives
        archivedDive.LoadHeaderAndLatestRevision()
        ' copy the base directory of each file too
        Dim os_success_emp_quickref As Boolean = False
        Dim os_success_dive_quickref As Boolean = False

        If archivedDive.LatestRevision IsNot Nothing Then
          If archivedDive.LatestRevision.Data IsNot Nothing Then

            If archivedDive.LatestRevision.Data.Diver IsNot Nothing Then
              Dim xmlDiveByEmp As New XmlFile_AxDivesQuickRef(DataInterface.DataRootPath + SqlStrings.DataFolderName,
                                                archivedDive.LatestRevision.Data.Diver.ID)
              os_success_emp_quickref = xmlDiveByEmp.Add(archivedDive.Header, True)

            End If


            If archivedDive.LatestRevision.Data.Project IsNot Nothing Then
              Dim xmlDivesByProj As New XmlFile_AxDivesQuickRef(DataInterface.DataRootPath + SqlStrings.DataFolderName,
                                                archivedDive.LatestRevision.Data.Project.ProjectID)
              os_success_dive_quickref = xmlDivesByProj.Add(archivedDive.Header, True)
            End If

            If os_success_emp_quickref Or os_success_dive_quickref Then

              Try
                Dim sourceDirInfo As DirectoryInfo = New DirectoryInfo(dirpath + SqlStrings.FileSystemSeparator + archivedDive.Header.ID)
                Dim targetDirPath As String = DataInterface.DataRootPath + SqlStrings.DataFolderName + archivedDive.Header.ID
                If IsInsideFolder(DataInterface.DataRootPath + SqlStrings.DataFolderName, targetDirPath) AndAlso
                    IsInsideFolder(dirpath, sourceDirInfo.FullName) Then
                  My.Computer.FileSystem.CreateDirectory(targetDirPath)

                  CopyDirectory(sourceDirInfo, targetDirPath)
                End If
              Catch ex As Exception
                ' There is not data associated with the dive and that is allright
              End Try

            End If
          End If
        End If
      Next

      archivedDives.Dispose()

      retMyAxEmployee.GetEmployeeData()

    End If

    Return retMyAxEmployee


  End Function


  Private Shared Sub ImportExistingEmployee(dirpath As String, empImp As AxEmployee, empExp As AxEmployee_ViewModel)
    ' open ArchivedDives on the disk
    ' open ArchivedDives in the db
    ' update the existing dives in db !!
    ' update the number of revisions too
    Dim archivedDivesDS As New DataInterface_ArchivedDives(empImp.ID, dirpath + SqlStrings.FileSystemSeparator, False)
    Dim archivedDivesDB As New DataInterface_ArchivedDives(empExp.ID, False)
    archivedDivesDS.Load()
    archivedDivesDB.Load()

    ' Now the two archived dive lists are loaded
    ' compare dives and merge the changes
    For Each archDiveDS As ArchivedDive_ViewModel In archivedDivesDS.ArchivedDives
      ' load the header and revision count only !!
      archDiveDS.LoadHeaderAndRevisions()

      Dim os_divePresentInBothDbs As Boolean = False

      For Each archDiveDB As ArchivedDive_ViewModel In archivedDivesDB.ArchivedDives
        ' check whether the dive exists in both systems
        If archDiveDS.Header.ID = archDiveDB.Header.ID Then
          ' now check whether revisions have to be added !!

          archDiveDB.LoadHeaderAndRevisions()
          Dim indexDb As Integer = archDiveDB.Revisions.Count
          Dim indexIm As Integer = archDiveDS.Revisions.Count

          If indexIm > indexDb Then
            ' There ar new revisions and they have to be imported 
            ' but maintain also the alphapetic name (count) !!

            ' HERE ONLY NEW REVISIONS are added. As the databases are not loaded it is not 
            ' possible to change already existing revisions. It would require to open each entry 
            ' and check for every name. Let's just keep it simple.
            For index As Integer = indexDb To indexIm - 1

              archDiveDS.Revisions(index).LoadData()

              archDiveDB.UpdateRevision(archDiveDS.Revisions(index).Data, True) ' Set AutoNaming to true!!

            Next
          End If

          ' Found an existing entry in db, which then is updated, so no add needed;
          ' set flag for dive.
          os_divePresentInBothDbs = True

          Exit For
        End If
      Next

      If Not os_divePresentInBothDbs Then

        ' dive is not presented in both systems; so it has to be added to the Db and the number of revision has to be set
        archDiveDS.LoadHeaderAndLatestRevision()

        If archDiveDS.LatestRevision IsNot Nothing Then
          If archDiveDS.LatestRevision.Data IsNot Nothing Then
            ' copy the base directory of each file too
            Dim os_success_emp_quickref As Boolean = False
            Dim os_success_dive_quickref As Boolean = False

            If archDiveDS.LatestRevision.Data.Diver IsNot Nothing Then
              Dim xmlDiveByEmp As New XmlFile_AxDivesQuickRef(DataInterface.DataRootPath + SqlStrings.DataFolderName,
                                                archDiveDS.LatestRevision.Data.Diver.ID)
              os_success_emp_quickref = xmlDiveByEmp.Add(archDiveDS.Header, False)

            End If


            If archDiveDS.LatestRevision.Data.Project IsNot Nothing Then
              Dim xmlDivesByProj As New XmlFile_AxDivesQuickRef(DataInterface.DataRootPath + SqlStrings.DataFolderName,
                                                archDiveDS.LatestRevision.Data.Project.ProjectID)
              os_success_dive_quickref = xmlDivesByProj.Add(archDiveDS.Header, False)
            End If

            If os_success_emp_quickref Or
                os_success_dive_quickref Then


              Try
                Dim sourceDirInfo As DirectoryInfo = New DirectoryInfo(dirpath + SqlStrings.FileSystemSeparator + archDiveDS.Header.ID)
                Dim targetDirPath As String = DataInterface.DataRootPath + SqlStrings.DataFolderName + archDiveDS.Header.ID
                If IsInsideFolder(DataInterface.DataRootPath + SqlStrings.DataFolderName, targetDirPath) AndAlso
                    IsInsideFolder(dirpath, sourceDirInfo.FullName) Then
                  My.Computer.FileSystem.CreateDirectory(targetDirPath)

                  CopyDirectory(sourceDirInfo, targetDirPath)
                End If
              Catch ex As Exception
                ' There is not data associated with the dive and that is allright
              End Try

            End If  ' CopyDirectory Finished


          End If ' latestRevision.Data
        End If ' latestRevision
      End If
    Next

    archivedDivesDS.Dispose()
    archivedDivesDB.Dispose()

    empExp.GetEmployeeData()

  End Sub

#End Region

End Class
