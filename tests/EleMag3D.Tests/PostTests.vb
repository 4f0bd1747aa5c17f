Public Class PostTests
    ' Opens a post-processing item from the menu on plates.dat and its result file, and presses 設定.
    Friend Shared Function OpenPost(ByVal item As Func(Of ElMa3DMenu, MenuItem), ByVal d As String) As ElMa3DMenu
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = d
        item(m).PerformClick()
        Dim p As ElMa3DPost = OpenForm(Of ElMa3DPost)()
        p.TextBox1.Text = Data("plates.dat", d)
        p.TextBox2.Text = Data("plates.rep", d)
        p.Button1.PerformClick()
        Return m
    End Function

    ' Job 19: the contour of the potential runs from 0 to 100, 50 at z = 0.5.
    <Fact>
    Public Sub ContourFigure()
        Dim d As String = Begin()
        Dim m = OpenPost(Function(x) x.MenuContour, d)
        Dim f As ElMa3DPos1 = OpenForm(Of ElMa3DPos1)()
        Assert.Equal("0", f.TextBox2.Text)
        Assert.Equal("100", f.TextBox3.Text)
        f.TextBox3.Text = "0"
        f.Button1.PerformClick()
        Assert.True(Said("作画範囲の最小値、最大値が正しくありません！"))
        Assert.Null(OpenForm(Of ElMa3DPos3)())
        f.TextBox3.Text = "100"
        f.Button1.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal(0.0F, VdispMin)
        Assert.Equal(100.0F, VdispMax)
        For n As Integer = 1 To Npoint
            If Zdata(n) = 0.5 Then Assert.InRange(Tu(n), 49.99F, 50.01F)
        Next
        Assert.NotNull(OpenForm(Of ElMa3DPos3)().PictureBox1.Image)
        CloseAll()
        m.Dispose()
    End Sub
End Class

Public Class ContourFileTests
    ' A result file that ends before the node block gives a file error and no figure.
    <Fact>
    Public Sub ShortResultFile()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Fy = Path.Combine(d, "short.rep")
        File.WriteAllLines(Fy, File.ReadAllLines(Data("plates.rep", d)).Take(9))
        Kvalue = 1
        Dim f As New ElMa3DPos1
        f.Show()
        f.TextBox2.Text = "0"
        f.TextBox3.Text = "100"
        f.Button1.PerformClick()
        Assert.Equal(2, Shown.Where(Function(s) s.StartsWith("ファイルエラー|")).Count())
        Assert.Null(OpenForm(Of ElMa3DPos3)())
        f.Dispose()
    End Sub
End Class
