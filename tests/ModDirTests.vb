Imports System.Globalization
Imports System.IO
Imports WPFViewer
Imports Xunit

''' <summary>
''' The file helpers behind the photo tooltip, the window title and the logbook watcher.
''' </summary>
Public Class ModDirTests

    <Fact>
    Public Sub GetFileSizeShowsBytesKilobytesAndMegabytes()
        ' A fresh temporary folder, deleted with its files in Finally.
        Dim Folder As String = Directory.CreateTempSubdirectory().FullName
        Dim Culture As CultureInfo = CultureInfo.CurrentCulture
        Try
            ' German culture makes the decimal separator a comma, so the expected texts are fixed.
            CultureInfo.CurrentCulture = New CultureInfo("de-DE")
            ' A missing file gives 0 Bytes rather than an error.
            Assert.Equal("0 Bytes", modDir.GetFileSize(Path.Combine(Folder, "missing.jpg")))
            For Each Size As Integer In {100, 1536, 1572864}
                File.WriteAllBytes(Path.Combine(Folder, Size & ".jpg"), New Byte(Size - 1) {})
            Next
            Assert.Equal("100 Bytes", modDir.GetFileSize(Path.Combine(Folder, "100.jpg")))
            ' 1536 bytes is 1536 / 1024 = 1.5 KB, and 1572864 is 1.5 * 1024 * 1024, so 1.5 MB;
            ' both show two decimals.
            Assert.Equal("1,50 KB", modDir.GetFileSize(Path.Combine(Folder, "1536.jpg")))
            Assert.Equal("1,50 MB", modDir.GetFileSize(Path.Combine(Folder, "1572864.jpg")))
        Finally
            CultureInfo.CurrentCulture = Culture
            Directory.Delete(Folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub FileOnlyAndPathOnlySplitTheLogbookPath()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "Logbooks")
        Dim LogFile As String = Path.Combine(Folder, "My Dives.mdb")
        ' False keeps the extension and True drops it; PathOnly returns the folder without a
        ' trailing separator.
        Assert.Equal("My Dives.mdb", modDir.FileOnly(LogFile, False))
        Assert.Equal("My Dives", modDir.FileOnly(LogFile, True))
        Assert.Equal(Folder, modDir.PathOnly(LogFile))
    End Sub
End Class
