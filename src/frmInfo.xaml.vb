Imports System.Windows.Documents

Public Class frmInfo
    Private Sub frmInfo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Update version info in code, because of automatic project file versioning
        Dim version As Run = CType(Me.docFlow.Document.Blocks.FirstBlock.FindName("VersionInfo"), Run)
        version.Text = "Version " & My.Application.Info.Version.ToString
    End Sub

    ''' <summary>
    ''' Takes no parameters; relaxed delegate conversion lets it handle the Hyperlink Click.
    ''' </summary>
    Private Sub OpenHomepage()
        Process.Start("http://www.vendor.example/redirect.php?ID=122")
    End Sub
End Class
