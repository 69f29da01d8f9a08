''' <summary>
''' Placeholder names for the program's hidden text table (never its texts).
''' </summary>
Friend Module HiddenTable
    ''' <summary>
    ''' Grows aaa.ado.CachedStrings to 5000 "h"+index placeholders, keeping every entry already set.
    ''' The lock keeps concurrent tests from replacing the array at the same time.
    ''' </summary>
    Friend Sub Fill()
        SyncLock GetType(HiddenTable)
            If aaa.ado.CachedStrings Is Nothing OrElse aaa.ado.CachedStrings.Length < 5000 Then
                Dim t = Enumerable.Range(0, 5000).Select(Function(i) "h" & i).ToArray()
                If aaa.ado.CachedStrings IsNot Nothing Then
                    For i = 0 To aaa.ado.CachedStrings.Length - 1
                        ' Only entries that are not null are copied over. A table already 5000 or
                        ' longer skips the whole branch.
                        If aaa.ado.CachedStrings(i) IsNot Nothing Then t(i) = aaa.ado.CachedStrings(i)
                    Next
                End If
                aaa.ado.CachedStrings = t
            End If
        End SyncLock
    End Sub
End Module
