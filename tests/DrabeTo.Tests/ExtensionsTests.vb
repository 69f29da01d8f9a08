''' <summary>
''' Copying a project folder (A.Extensions.CopyDirectory), as the projects page does, with its progress.
''' </summary>
Public Class ExtensionsTests

    <Fact>
    Public Sub CopyDirectory_CopiesTheTreeAndReportsEachFile()
        ' Each run works in its own GUID-named folder under the temp path. Everything, the target
        ' included, sits under root, so the Finally can remove it all with one recursive delete.
        Dim root = Path.Combine(Path.GetTempPath(), "drabeto-copy-" & Guid.NewGuid().ToString("N"))
        Dim src = Directory.CreateDirectory(Path.Combine(root, "src"))
        File.WriteAllText(Path.Combine(src.FullName, "a.txt"), "a")
        File.WriteAllText(Path.Combine(src.FullName, "b.txt"), "b")
        Directory.CreateDirectory(Path.Combine(src.FullName, "sub"))
        File.WriteAllText(Path.Combine(src.FullName, "sub", "c.txt"), "c")
        Dim target = Path.Combine(root, "target")
        Try
            Dim reports As New List(Of A.Extensions.CopyProgressEventArgs)
            ' The target folder is not created beforehand, so the test expects CopyDirectory to
            ' create it and its sub folder. Each progress report is collected for the checks
            ' below.
            A.Extensions.CopyDirectory(src, target, Sub(sender, e) reports.Add(e))

            Assert.Equal("c", File.ReadAllText(Path.Combine(target, "sub", "c.txt")))
            Assert.True(File.Exists(Path.Combine(target, "a.txt")))
            Assert.True(File.Exists(Path.Combine(target, "b.txt")))
            ' Three files in the tree, one of them nested, give the 1-based indices 1, 2 and 3,
            ' and every report carries the total of 3.
            Assert.Equal({1, 2, 3}, reports.Select(Function(r) r.Index).ToArray())
            Assert.All(reports, Sub(r) Assert.Equal(3, r.Count))
            ' After the third of three files, the fraction is 3 / 3 = 1.0.
            Assert.Equal(1.0, reports.Last.FractionDone)
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

End Class
