Public Class FileTests
    ' Opens AnalDat6 from the main menu item, points it at the file and presses 設定.
    Private Shared Sub RunFileForm(ByVal item As MenuItem, ByVal f As String)
        item.PerformClick()
        Dim a As AnalDat6 = OpenForm(Of AnalDat6)()
        a.TextBox1.Text = f
        a.Button1.PerformClick()
        Assert.True(a.IsDisposed)
    End Sub

    ' Jobs 2, 3 and 4: load, save, save again with a backup, reopen from the recent list.
    <Fact>
    Public Sub LoadSaveAndRecentFiles()
        Dim d As String = Begin()
        Dim src As String = Data("plates.dat", d)
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = d
        RunFileForm(m.MenuFile0, src)
        Assert.Equal(141, Npoint)
        Assert.Equal(16, Nelem)
        Assert.Equal(src, UFileA(1))
        Assert.Equal(src, Fm)

        Dim out As String = Path.Combine(d, "out.dat")
        RunFileForm(m.MenuFile3, out)
        Assert.Equal(File.ReadAllText(src), File.ReadAllText(out))
        Assert.True(Said("ファイル保存完了"))
        Assert.Equal(out, UFileA(1))
        Assert.Equal(src, UFileA(2))

        File.WriteAllText(out, "earlier")
        RunFileForm(m.MenuFile3, out)
        Assert.Equal("earlier", File.ReadAllText(Path.Combine(d, "out.bak")))
        Assert.Equal("", UFileA(3))

        ' The recent-file item reloads the file it shows.
        Nelem = 0
        m.UseFileA2.PerformClick()
        OpenForm(Of AnalDat6)().Button1.PerformClick()
        Assert.Equal(16, Nelem)
        Assert.Equal(src, Fm)
        Assert.Equal(src, UFileA(1))
        ' The first entry reopened keeps the list as it is.
        m.UseFileA1.PerformClick()
        OpenForm(Of AnalDat6)().Button1.PerformClick()
        Assert.Equal(out, UFileA(2))
        ' With unsaved changes it asks first, as the load item does; No loads nothing.
        KdataChange = 1
        Answers.Enqueue(MsgBoxResult.No)
        m.UseFileA2.PerformClick()
        Assert.True(Said("データ変更の警告|"))
        Assert.Null(OpenForm(Of AnalDat6)())
        Assert.Equal(src, Fm)
        m.Dispose()
    End Sub

    ' A file that is not this program's leaves the model and the recent list as they were.
    <Fact>
    Public Sub WrongFileChangesNothing()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim bad As String = Path.Combine(d, "bad.dat")
        File.WriteAllText(bad, "something,else" & vbLf)
        InOut = 0
        Dim a As New AnalDat6
        a.Show()
        a.TextBox1.Text = bad
        a.Button1.PerformClick()
        Assert.True(Said("本ソフトのUTF-8データファイルとは違います！"))
        Assert.Equal(141, Npoint)
        Assert.Equal("", UFileA(1))
        Assert.False(File.Exists(Path.Combine(d, "EleMag3D.tmp")))
        a.Dispose()
    End Sub
End Class
