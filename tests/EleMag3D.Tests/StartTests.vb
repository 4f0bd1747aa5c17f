Public Class StartTests
    ' Job 1: the main window reads the recent-file list from DirOpen and shows it.
    <Fact>
    Public Sub LoadShowsRecentFiles()
        Dim list As String = Path.Combine(Application.StartupPath, "ElMa3DUFileA.tmp")
        File.WriteAllLines(list, {"/d/a.dat", "/d/b.dat"})
        Dim f As New ElMa3DMenu
        f.Show()
        File.Delete(list)
        Assert.True(f.UseFileA1.Enabled)
        Assert.Equal("1: /d/a.dat", f.UseFileA1.Text)
        Assert.Equal("2: /d/b.dat", f.UseFileA2.Text)
        Assert.False(f.UseFileA3.Enabled)
        Assert.Equal("", f.UseFileA6.Text)
        f.Dispose()
    End Sub
End Class
