''' <summary>
''' The texts the project selection page puts together: messages, file names, the archiver's
''' command line (Windows PowerShell's Compress-Archive) and the names of the file tree's
''' properties it follows.
''' </summary>
Partial Public NotInheritable Class Globals

    ''' <summary>A file name may not hold this text; a rename replaces it with NameReplacementText.</summary>
    Public Const InvalidNameText As String = "."
    Public Const NameReplacementText As String = "_"
    Public Shared ReadOnly MessageSeparator As String = Environment.NewLine
    ''' <summary>Closes a quoted name: a title's, or a path's on the archiver's command line.</summary>
    Public Const QuoteMark As String = "'"

    ''' <summary>Files whose path holds ViewerFileMarker open in ViewerExecutable, the others in their own program.</summary>
    Public Const ViewerFileMarker As String = ".log"
    Public Const ViewerExecutable As String = "notepad.exe"

    ''' <summary>Files that can be exported (the dive logs, in lower case) and the archive they go to.</summary>
    Public Const ExportFilter As String = "Zip (*.zip)|*.zip"
    Public Const ExportFileExtension As String = ".pdf"
    Public Const ArchiverExecutable As String = "powershell.exe"
    Public Const ArchiveSingleArguments As String = "-NoProfile -Command Compress-Archive -LiteralPath '"
    Public Const ArchiveMultiArguments As String = ArchiveSingleArguments
    Public Const ArgumentSeparator As String = "','"
    Public Const ArchiveTargetArguments As String = "' -DestinationPath '"

    Public Const TreeSelectedPathProperty As String = NameOf(UC_FileFolderTreeView.SelectedPath)
    Public Const TreeSelectedItemsProperty As String = NameOf(UC_FileFolderTreeView.SelectedItems)

End Class
