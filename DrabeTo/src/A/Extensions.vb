' Copies a directory tree into a target path and can report progress after each file. The public
' overloads first count every file under the source with CountFiles, then start the private
' recursive copy with a shared counter starting at zero. The counter is passed ByRef through the
' recursion, so numbering keeps running across all nested directories. Each directory copies its
' subdirectories before its own files, and the handler gets the root source directory as sender
' with a fresh CopyProgressEventArgs.
Imports DrabeTo
Imports System.IO

Namespace Global.A
Module Extensions

    Sub CopyDirectory(ByVal sourceDir As DirectoryInfo, ByVal targetDir As String)
        Dim dest As New DirectoryInfo(targetDir)

        'Call th private copy method
        Dim index As Integer = 0
        CopyDirectory(sourceDir, sourceDir, dest, index, CountFiles(sourceDir), Nothing)
    End Sub

    ''' <summary>
    ''' Same copy as the overload above, but act is called after every copied file.
    ''' </summary>
    Sub CopyDirectory(ByVal sourceDir As DirectoryInfo, ByVal targetDir As String, ByVal act As CopyProgressEventHandler)
        Dim dest As New DirectoryInfo(targetDir)

        'Call th private copy method
        Dim index As Integer = 0
        CopyDirectory(sourceDir, sourceDir, dest, index, CountFiles(sourceDir), act)
    End Sub

    ''' <summary>
    ''' source stays the root for every nested call and is only used as the handler's sender, while
    ''' local is the directory currently being walked.
    ''' </summary>
    Private Sub CopyDirectory(ByVal source As DirectoryInfo, ByVal local As DirectoryInfo,
                              ByVal target As DirectoryInfo, ByRef index As Integer,
                              ByVal count As Integer, ByVal act As CopyProgressEventHandler)

        ' DirectoryInfo.Create does nothing when the directory already exists, so copying into an
        ' existing target is allowed.
        target.Create()

        'Copy all the sub dirs
        Dim subdir As DirectoryInfo
        For Each subdir In local.GetDirectories()

            'Create subdir and copy
            CopyDirectory(source, subdir, New DirectoryInfo(IO.Path.Combine(target.FullName, subdir.Name)), index, count, act)
        Next

        'Copy all the files from this dir
        For Each fil As FileInfo In local.GetFiles()
            ' Overwrite is True, so files already in the target are replaced.
            fil.CopyTo(IO.Path.Combine(target.FullName, fil.Name), True)

            ' The counter is raised after the copy, so with 12 files the reports carry Index 1
            ' through 12 and the last one equals Count.
            index += 1
            If act IsNot Nothing Then _
                act(source, New CopyProgressEventArgs With {.Index = index, .Count = count, .File = fil})
        Next
    End Sub

    ''' <summary>
    ''' The total is taken before copying starts, so files added to the source during the copy can
    ''' push Index past Count.
    ''' </summary>
    Private Function CountFiles(ByVal dir As DirectoryInfo) As Integer
        Dim count As Integer
        For Each item As DirectoryInfo In dir.GetDirectories
            count += CountFiles(item)
        Next
        count += dir.GetFiles.Count
        Return count
    End Function

    Public Class CopyProgressEventArgs : Inherits EventArgs

        Public Property File As FileInfo
        Public Property Index As Integer
        Public Property Count As Integer
        ''' <summary>
        ''' Index and Count are integers, but VB's / operator returns a Double, so a Count of zero
        ''' gives NaN or infinity rather than an exception.
        ''' </summary>
        Public ReadOnly Property FractionDone As Double
            Get
                ' Index 3 with Count 12 gives 0.25.
                Return Me.Index / Me.Count
            End Get
        End Property
        Public ReadOnly Property Message As String
            Get
                Return String.Format(C_ML.CLB_CAD, Me.Index, Me.Count)
            End Get
        End Property

        ''' <summary>
        ''' create new args to report progress
        ''' </summary>
        Sub New()

        End Sub

    End Class

    Delegate Sub CopyProgressEventHandler(sender As Object, e As CopyProgressEventArgs)

End Module
End Namespace
