Public Class CalcTests
    ' The potential column of the node block of a result file, by node number.
    Friend Shared Function NodeValues(ByVal rep As String, Optional ByVal column As Integer = 1) As Dictionary(Of Integer, Double)
        Dim lines As String() = File.ReadAllLines(rep)
        Dim i As Integer = Array.IndexOf(lines, "＊＊ 節点の計算出力 ＊＊") + 2
        Dim v As New Dictionary(Of Integer, Double)
        For n As Integer = 1 To Npoint
            Dim f As String() = lines(i + n - 1).Split(","c)
            v(CInt(f(0))) = Val(f(column))
        Next
        Return v
    End Function

    ' Runs the calculation form as the menu opens it, on the file f.
    Friend Shared Function Solve(ByVal f As String, Optional ByVal rep As String = Nothing) As ElMa3DCalc
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = Path.GetDirectoryName(f)
        m.MenuCal0.PerformClick()
        Dim c As ElMa3DCalc = OpenForm(Of ElMa3DCalc)()
        c.TextBox1.Text = f
        c.TextBox2.Text = If(rep, Path.ChangeExtension(f, ".rep"))
        c.Button1.PerformClick()
        m.Dispose()
        Return c
    End Function

    ' Job 16: plates.dat solves to the linear potential 100 z.
    <Fact>
    Public Sub SolvesPlates()
        Dim d As String = Begin()
        Dim f As String = Data("plates.dat", d)
        Dim c As ElMa3DCalc = Solve(f)
        Dim rep As String = Path.Combine(d, "plates.rep")
        Assert.True(Said("計算確認|"))
        Assert.Contains("＜最大値データ＞", File.ReadAllLines(rep))
        Dim v = NodeValues(rep)
        For n As Integer = 1 To Npoint
            Assert.InRange(v(n), 100 * Zdata(n) - 0.01, 100 * Zdata(n) + 0.01)
        Next
        Assert.True(Enumerable.Range(1, Npoint).Count(Function(n) Zdata(n) = 0.5) > 0)
        Assert.True(c.IsDisposed)
    End Sub

    ' Two materials in series: the interface has 66.667 V.
    <Fact>
    Public Sub SolvesLayers()
        Dim d As String = Begin()
        Solve(Data("layers.dat", d))
        Dim v = NodeValues(Path.Combine(d, "layers.rep"))
        For n As Integer = 1 To Npoint
            If Zdata(n) = 0.5 Then Assert.InRange(v(n), 66.657, 66.677)
        Next
    End Sub

    ' An empty result name or a wrong value stops before any run.
    <Fact>
    Public Sub WrongSettingsRunNothing()
        Dim d As String = Begin()
        Dim f As String = Data("plates.dat", d)
        Solve(f, "")
        Assert.True(Said("解析結果ファイルが指定されていません！"))
        Dim c As ElMa3DCalc = OpenForm(Of ElMa3DCalc)()
        c.TextBox2.Text = Path.Combine(d, "p.rep")
        c.TextBox5.Text = "2"
        c.Button1.PerformClick()
        Assert.True(Said("環境材料番号が正しくありません！"))
        Assert.Empty(Directory.GetFiles(d, "*.rep"))
        c.Dispose()
    End Sub
End Class

Public Class BatchTests
    ' Job 18: two copies of plates.dat are solved, a missing file is skipped and reported.
    <Fact>
    Public Sub SolvesEachFile()
        Dim d As String = Begin()
        Dim f1 As String = Data("plates.dat", d)
        Dim f2 As String = Path.Combine(d, "second.dat")
        File.Copy(f1, f2)
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = d
        m.MenuCalB.PerformClick()
        Dim b As ElMa3DCalB = OpenForm(Of ElMa3DCalB)()
        b.ListBox1.Items.AddRange({f1, Path.Combine(d, "none.dat"), f2})
        b.Button1.PerformClick()
        Dim summary As String = Shown.Last()
        Assert.StartsWith("計算確認|", summary)
        Assert.Contains(Path.Combine(d, "none.dat"), summary)
        For Each rep As String In {Path.Combine(d, "plates.rep"), Path.Combine(d, "second.rep")}
            Assert.Contains(rep, summary)
            Dim v = CalcTests.NodeValues(rep)
            For n As Integer = 1 To Npoint
                Assert.InRange(v(n), 100 * Zdata(n) - 0.01, 100 * Zdata(n) + 0.01)
            Next
        Next
        Assert.True(b.IsDisposed)
        m.Dispose()
    End Sub
End Class
