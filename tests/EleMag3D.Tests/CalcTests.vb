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

    ' Writes the model in memory to name.dat in d, solves it from the menu and returns the path of
    ' the result file. The first fixed values of every face row are set to 0 first, as on the layers'
    ' top and bottom.
    Private Shared Function SolveModel(ByVal d As String, ByVal name As String, Optional ByVal fixed As Integer = 0) As String
        For i As Integer = 1 To NboundS
            For k As Integer = 1 To fixed
                JdirectS(i, k) = 1 : VdirectS(i, k) = 0
            Next
        Next
        Dim f As String = Path.Combine(d, name & ".dat")
        DfileOutU(f)
        Solve(f)
        Return Path.ChangeExtension(f, ".rep")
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

    ' A uniform charge 800 ε between the plates, with the nodes numbered out of order so that the
    ' solver renumbers them: V = 100 z + 400 z (1 - z), and the Coulomb force is -100 ρ along z.
    <Fact>
    Public Sub SolvesCharge()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        DataMat(1, 2) = 800 * DataMat(1, 1)
        Dim renum As Func(Of Integer, Integer) = Function(n) (2 * (n - 1)) Mod Npoint + 1
        Dim x = Xdata.Clone(), y = Ydata.Clone(), z0 = Zdata.Clone()
        For n As Integer = 1 To Npoint
            Xdata(renum(n)) = x(n) : Ydata(renum(n)) = y(n) : Zdata(renum(n)) = z0(n)
        Next
        For e As Integer = 1 To Nelem
            For j As Integer = 1 To 20
                NNelem(e, j) = renum(NNelem(e, j))
            Next
        Next
        For i As Integer = 1 To NboundP
            NrestP(i) = renum(NrestP(i))
        Next
        Dim rep As String = SolveModel(d, "charge")
        Dim v = NodeValues(rep)
        For n As Integer = 1 To Npoint
            Dim z As Double = Zdata(n)
            Assert.InRange(v(n), 100 * z + 400 * z * (1 - z) - 0.01, 100 * z + 400 * z * (1 - z) + 0.01)
        Next
        Dim lines As String() = File.ReadAllLines(rep)
        Dim force As String() = lines(Array.IndexOf(lines, "＊＊ 電荷部が受けるクーロン力 ＊＊") + 2).Split(","c)
        Assert.InRange(Val(force(3)), -100 * DataMat(1, 2) * 1.001, -100 * DataMat(1, 2) * 0.999)
        Assert.InRange(Math.Abs(Val(force(1))) + Math.Abs(Val(force(2))), 0, DataMat(1, 2) * 0.001)
    End Sub

    ' Magnetostatic layers, Jx = 1E6 A/m² in the lower one, A fixed at 0 on top and bottom:
    ' Ax(0.5) = μ J / 16, and the Lorentz force on the lower layer is μ J² / 16 along z.
    <Fact>
    Public Sub SolvesCurrentForce()
        Dim d As String = Begin()
        Load(Data("layers.dat", d))
        KindField = 2 : Ndim = 3 : Mprop = 3 : NMdivMax = 1
        ReDim NMdiv(2), KindJdef(2), BMat(2, 1), Rmyu(2, 1), DataMat(2, 3)
        For m As Integer = 1 To 2
            NMdiv(m) = 1 : BMat(m, 1) = 10 : Rmyu(m, 0) = 4.0E-7 * Math.PI : Rmyu(m, 1) = Rmyu(m, 0)
        Next
        DataMat(1, 1) = 1000000.0
        Dim lines As String() = File.ReadAllLines(SolveModel(d, "current", 3))
        Dim force As String() = lines(Array.IndexOf(lines, "＊＊ 電流部が受けるローレンツ力 ＊＊") + 2).Split(","c)
        Dim fz As Double = 4.0E-7 * Math.PI * 1.0E+12 / 16
        Assert.InRange(Val(force(3)), fz * 0.999, fz * 1.001)
    End Sub

    ' The layers at 1 Hz: Jx = 1E6 A/m² in the lower one, σ = 1000 S/m in the upper one, far thinner
    ' than the skin depth. The eddy density is ω σ A of the static field, ω σ μ J (1 - z) / 8, and
    ' the loss ω² σ (μ J / 8)² / 24.
    <Fact>
    Public Sub SolvesEddyCurrent()
        Dim d As String = Begin()
        Load(Data("layers.dat", d))
        KindField = 3 : Ndim = 8 : Mprop = 5 : Cycle = 1
        ReDim KindJdef(2), DataMat(2, 5)
        DataMat(1, 1) = 4.0E-7 * Math.PI : DataMat(2, 1) = DataMat(1, 1)
        DataMat(1, 3) = 1000000.0
        DataMat(2, 2) = 1000.0
        Dim lines As String() = File.ReadAllLines(SolveModel(d, "eddy", 4))
        Dim a As Double = 4.0E-7 * Math.PI * 1000000.0 / 8, w As Double = 2 * Math.PI
        Dim j0 As Integer = Array.IndexOf(lines, "出力３") + 2
        For n As Integer = 1 To Npoint
            If Zdata(n) = 0.75 Then Assert.InRange(Val(lines(j0 + n - 1).Split(","c)(4)), w * 1000 * a / 4 * 0.995, w * 1000 * a / 4 * 1.005)
        Next
        Dim loss As Double = Val(lines(Array.IndexOf(lines, "＊＊ 材料別の渦電力 ＊＊") + 2).Split(","c)(1))
        Assert.InRange(loss, w * w * 1000 * a * a / 24 * 0.995, w * w * 1000 * a * a / 24 * 1.005)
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
