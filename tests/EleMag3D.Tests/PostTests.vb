Public Class PostTests
    ' Opens a post-processing item from the menu on plates.dat and its result file, and presses 設定.
    Friend Shared Function OpenPost(ByVal item As Func(Of ElMa3DMenu, MenuItem), ByVal d As String, Optional ByVal rep As String = Nothing) As ElMa3DMenu
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = d
        item(m).PerformClick()
        Dim p As ElMa3DPost = OpenForm(Of ElMa3DPost)()
        p.TextBox1.Text = Data("plates.dat", d)
        p.TextBox2.Text = If(rep, Data("plates.rep", d))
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
        DrawTests.DragsKeepTheirStart(OpenForm(Of ElMa3DPos3)(), OpenForm(Of ElMa3DPos3)().PictureBox1)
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

Public Class OutputTests
    ' Job 21: the rounded copy is written where the save dialog points; z = 0.5 still reads 50.
    <Fact>
    Public Sub RoundsResultFile()
        Dim d As String = Begin()
        Dim out As String = Path.Combine(d, "rounded.rep")
        DialogFiles.Enqueue(out)
        Answers.Enqueue(MsgBoxResult.Yes)
        Dim m = PostTests.OpenPost(Function(x) x.MenuPostM, d)
        Assert.True(Said("ファイル出力理完了|"))
        Dim v = CalcTests.NodeValues(out)
        For n As Integer = 1 To Npoint
            If Zdata(n) = 0.5 Then Assert.Equal(50.0, v(n))
        Next
        m.Dispose()
    End Sub

    ' Job 22: the main values show the title and the maximum table, 電位 100.
    <Fact>
    Public Sub ShowsMainValues()
        Dim d As String = Begin()
        Answers.Enqueue(MsgBoxResult.No)
        Dim m = PostTests.OpenPost(Function(x) x.MenuPostKD, d)
        Dim shownText As String = Shown.Last()
        Assert.StartsWith("解析結果の主要値表示|plates 2x2x4 0V-100V", shownText)
        Assert.Contains("＜最大値データ＞", shownText)
        Assert.Matches("電位, +100,", shownText)
        m.Dispose()
    End Sub

    ' Job 20: the vector figure opens, draws, and reads the flux density of node 1.
    <Fact>
    Public Sub VectorFigure()
        Dim d As String = Begin()
        Dim m = PostTests.OpenPost(Function(x) x.MenuVector, d)
        Dim f As ElMa3DPos6 = OpenForm(Of ElMa3DPos6)()
        Assert.NotNull(f.PictureBox1.Image)
        Dim row As String() = File.ReadAllLines(Path.Combine(d, "plates.rep")).First(Function(l) l.StartsWith(" 1,")).Split(","c)
        For k As Integer = 1 To 3
            Assert.Equal(CSng(row(k + 1)), Tu(k))
        Next
        Assert.InRange(Tu(3), -8.86E-10, -8.85E-10)
        DrawTests.DragsKeepTheirStart(f, f.PictureBox1)
        ' With a node picked, views are not stored; many returns to the window, then a step back.
        Mouse(f.PictureBox1, "OnMouseDown", MouseButtons.Right, f.PictureBox1.Width \ 2, f.PictureBox1.Height \ 2)
        Assert.True(KmousePoint > 0)
        For i As Integer = 1 To 10
            Activate(f)
        Next
        f.Button6.PerformClick()
        CloseAll()
        m.Dispose()
    End Sub

    ' Result files that end before the maximum table or before the node block are reported as
    ' file errors by the rounding, the main values and the vector figure, and nothing is written.
    <Fact>
    Public Sub ShortResultFiles()
        Dim d As String = Begin()
        Dim lines As String() = File.ReadAllLines(Data("plates.rep", d))
        Dim noMax As String = Path.Combine(d, "nomax.rep"), noNodes As String = Path.Combine(d, "nonodes.rep")
        File.WriteAllLines(noMax, lines.Take(3))
        File.WriteAllLines(noNodes, lines.TakeWhile(Function(l) l <> "＊＊ 節点の計算出力 ＊＊"))
        Dim out As String = Path.Combine(d, "rounded.rep")
        Dim mainValues As Func(Of ElMa3DMenu, MenuItem) = Function(x) x.MenuPostKD
        Dim rounding As Func(Of ElMa3DMenu, MenuItem) = Function(x) x.MenuPostM
        Dim vectors As Func(Of ElMa3DMenu, MenuItem) = Function(x) x.MenuVector
        For Each c In {Tuple.Create(mainValues, noMax), Tuple.Create(rounding, noMax), Tuple.Create(rounding, noNodes), Tuple.Create(vectors, noMax)}
            Shown.Clear()
            ' Only the file with the maximum table reaches the save dialog of the rounding.
            If c.Item2 = noNodes Then DialogFiles.Enqueue(out) : Answers.Enqueue(MsgBoxResult.Yes)
            Dim m = PostTests.OpenPost(c.Item1, d, c.Item2)
            Assert.True(Said("ファイルエラー|解析結果ファイルを読み込めません！"))
            Assert.False(Said("ファイル出力理完了"))
            CloseAll()
            m.Dispose()
        Next
        Assert.False(File.Exists(out))
    End Sub

    ' Job 17: material 1 of plates.dat has volume 1.
    <Fact>
    Public Sub ComputesVolume()
        Dim m As New ElMa3DMenu
        m.Show()
        Dim d As String = Begin()
        m.MenuVolume.PerformClick()
        Dim f As ElMa3DVol = OpenForm(Of ElMa3DVol)()
        f.TextBox1.Text = Data("plates.dat", d)
        f.TextBox2.Text = Path.Combine(d, "vol.rep")
        f.Button1.PerformClick()
        Dim lines As String() = File.ReadAllLines(Path.Combine(d, "vol.rep"))
        Dim v As String() = lines(Array.IndexOf(lines, "材料番号、体積") + 1).Split(","c)
        Assert.Equal(1, CInt(v(0)))
        Assert.InRange(Val(v(1)), 0.9999, 1.0001)
        ' An empty output name is reported, and the volume is still shown.
        m.MenuVolume.PerformClick()
        f = OpenForm(Of ElMa3DVol)()
        f.TextBox2.Text = ""
        f.Button1.PerformClick()
        Assert.True(Said("オープンエラー|計算結果ファイルが開けません！"))
        Assert.StartsWith("計算確認|", Shown.Last())
        m.Dispose()
    End Sub

    ' Job 15: the X3D file parses, without fetching its DTD, with one Shape per outer face.
    <Fact>
    Public Sub WritesX3D()
        Dim m As New ElMa3DMenu
        m.Show()
        Dim d As String = Begin()
        m.MenuFile12.PerformClick()
        Dim f As X3Dout = OpenForm(Of X3Dout)()
        f.TextBox1.Text = Data("plates.dat", d)
        f.TextBox2.Text = Path.Combine(d, "plates.x3d")
        f.Button1.PerformClick()
        Dim doc As New Xml.XmlDocument() With {.XmlResolver = Nothing}
        Using r = Xml.XmlReader.Create(Path.Combine(d, "plates.x3d"), New Xml.XmlReaderSettings() With {.DtdProcessing = Xml.DtdProcessing.Ignore})
            doc.Load(r)
        End Using
        Assert.Equal("X3D", doc.DocumentElement.Name)
        Assert.Equal(40, doc.GetElementsByTagName("Shape").Count)
        ' An empty output name is reported, and the form stays for another.
        m.MenuFile12.PerformClick()
        f = OpenForm(Of X3Dout)()
        f.TextBox2.Text = ""
        f.Button1.PerformClick()
        Assert.True(Said("ファイルエラー|X3Dファイルを出力できません！"))
        Assert.False(f.IsDisposed)
        CloseAll()
    End Sub
End Class
