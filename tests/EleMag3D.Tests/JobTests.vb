' The model-editing jobs whose code is all in the first commit, each run from the menu.
Public Class JobTests
    Private Shared Function Menu() As ElMa3DMenu
        Dim m As New ElMa3DMenu
        m.Show()
        Return m
    End Function

    ' Job 5: an option turned off is written to ElMa3DMenu.tmp and read back by the next start.
    <Fact>
    Public Sub OptionIsKept()
        Dim opt As String = Path.Combine(Application.StartupPath, "ElMa3DMenu.tmp")
        Try
            Dim m = Menu()
            Assert.True(m.MenuOpt1.Checked)
            m.MenuOpt1.PerformClick()
            Assert.Equal("0", File.ReadAllLines(opt)(0))
            m.Dispose()
            Koption(1) = 1
            Dim m2 = Menu()
            Assert.False(m2.MenuOpt1.Checked)
            Assert.Equal(0, Koption(1))
            Assert.True(m2.MenuOpt2.Checked)
            m2.Dispose()
        Finally
            File.Delete(opt)
        End Try
    End Sub

    ' Merges f2 into f1 through 構造の合成, joining the nodes at the same place.
    Private Shared Sub Merge(ByVal m As ElMa3DMenu, ByVal f1 As String, ByVal f2 As String, ByVal answer As MsgBoxResult)
        m.MenuFile7.PerformClick()
        Dim f As ElMa3DDat9 = OpenForm(Of ElMa3DDat9)()
        f.TextBox1.Text = f1
        f.TextBox2.Text = f2
        f.RadioButton1.Checked = True
        Answers.Enqueue(answer)
        f.Button1.PerformClick()
    End Sub

    ' Job 9: plates.dat and a copy moved up by 1 merge on their shared plane.
    <Fact>
    Public Sub MergesTwoModels()
        Dim m = Menu()
        Dim d As String = Begin()
        Dim f1 As String = Data("plates.dat", d)
        Dim f2 As String = Path.Combine(d, "upper.dat")
        Load(f1)
        For n As Integer = 1 To Npoint
            Zdata(n) += 1
        Next
        DfileOutU(f2)
        Merge(m, f1, f2, MsgBoxResult.Yes)
        Assert.Equal(32, Nelem)
        Assert.Equal(261, Npoint)
        Assert.NotNull(OpenForm(Of AnalDat6)())
        Dim num As Integer
        DataCheck(0, num)
        Assert.Equal(0, num)
        CloseAll()
    End Sub

    ' Magnetostatic models: the added file's material differs, so the merged model has two, each
    ' with its own kind and its whole B-H curve from point 0.
    <Fact>
    Public Sub MergesMagneticMaterials()
        Dim m = Menu()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        KindField = 2 : Ndim = 3 : Mprop = 3 : NMdivMax = 1
        ReDim NMdiv(1), KindJdef(1), BMat(1, 1), Rmyu(1, 1), DataMat(1, 3)
        NMdiv(1) = 1 : BMat(1, 0) = 0.1 : BMat(1, 1) = 1 : Rmyu(1, 0) = 0.001 : Rmyu(1, 1) = 0.002
        DataMat(1, 3) = 1000
        Dim f1 As String = Path.Combine(d, "lower.dat")
        DfileOutU(f1)
        For n As Integer = 1 To Npoint
            Zdata(n) += 1
        Next
        KindJdef(1) = 2 : BMat(1, 0) = 0.2
        Dim f2 As String = Path.Combine(d, "upper.dat")
        DfileOutU(f2)
        Merge(m, f1, f2, MsgBoxResult.No)
        Assert.Equal(32, Nelem)
        Assert.Equal(2, Nmat)
        Assert.Equal({0, 2}, {KindJdef(1), KindJdef(2)})
        Assert.Equal({1, 1}, {NMdiv(1), NMdiv(2)})
        Assert.Equal({0.1F, 0.2F}, {BMat(1, 0), BMat(2, 0)})
        Assert.Equal(2, NumMat(32))
        CloseAll()
    End Sub

    ' Job 11: plates.dat passes the check; a node that no element uses is reported.
    <Fact>
    Public Sub ChecksData()
        Dim m = Menu()
        Begin()
        Load(Data("plates.dat", DirOpen))
        m.MenuFile8.PerformClick()
        Assert.True(Said("データＯＫ|"))
        Npoint += 1
        ReDim Preserve Xdata(Npoint) : ReDim Preserve Ydata(Npoint) : ReDim Preserve Zdata(Npoint)
        m.MenuFile8.PerformClick()
        Assert.StartsWith("データエラー|", Shown.Last())
        Assert.Contains("142", Shown.Last())
        ' An undefined node number and a flux face of an undefined element are reported too.
        NNelem(1, 1) = 143
        Nflux = 1 : ReDim KsurfFlux(1, 2) : ReDim Pnorm(1)
        KsurfFlux(1, 1) = 17 : KsurfFlux(1, 2) = 1
        m.MenuFile8.PerformClick()
        Assert.Contains("節点番号 143は定義されていません！", Shown.Last())
        Assert.Contains("要素番号が 17", Shown.Last())
        m.Dispose()
    End Sub

    ' Job 12: face 1 of elements 1 to 4 becomes face 2.
    <Fact>
    Public Sub RenumbersFaces()
        Dim m = Menu()
        Begin()
        Load(Data("plates.dat", DirOpen))
        Dim kb(8) As Integer
        Dim before As New List(Of Integer())
        For e As Integer = 1 To 4
            SurfaceSet(e, 1, kb)
            before.Add(kb.Skip(1).OrderBy(Function(x) x).ToArray())
        Next
        m.MenuFile9.PerformClick()
        Dim f As ElMa3DDat3 = OpenForm(Of ElMa3DDat3)()
        f.TextBox1.Text = "4" : f.TextBox2.Text = "1" : f.TextBox3.Text = "1" : f.TextBox4.Text = "2"
        f.Button1.PerformClick()
        Assert.True(Said("要素面番号の変更データが正しくありません！"))
        f.TextBox1.Text = "1" : f.TextBox2.Text = "4"
        Answers.Enqueue(MsgBoxResult.No)
        f.Button1.PerformClick()
        For e As Integer = 1 To 4
            SurfaceSet(e, 2, kb)
            Assert.Equal(before(e - 1), kb.Skip(1).OrderBy(Function(x) x).ToArray())
        Next
        Assert.Equal(1, KdataChange)
        CloseAll()
    End Sub

    ' Job 13: an enlarged outer mesh of a new material is added round the box.
    <Fact>
    Public Sub AddsOuterMesh()
        Dim m = Menu()
        Begin()
        Load(Data("plates.dat", DirOpen))
        m.MenuFile10.PerformClick()
        Dim f As ElMa3DDat5 = OpenForm(Of ElMa3DDat5)()
        f.TextBox1.Text = "2" : f.TextBox2.Text = "1"
        f.TextBox3.Text = "0" : f.TextBox4.Text = "0" : f.TextBox5.Text = "0"
        f.TextBox6.Text = "2"
        Answers.Enqueue(MsgBoxResult.No)
        f.Button1.PerformClick()
        Assert.True(Nelem > 16)
        Assert.Equal(2, Nmat)
        For e As Integer = 1 To Nelem
            Assert.Equal(If(e <= 16, 1, 2), NumMat(e))
        Next
        ' The new material starts with zero data, as the user then enters it.
        For j As Integer = 1 To Mprop
            DataMat(2, j) = DataMat(1, j)
        Next
        Dim num As Integer
        DataCheck(0, num)
        Assert.Equal(0, num)
        ' Two layers growing by 1.1 keep their new nodes apart from the old ones, however close.
        Load(Data("plates.dat", DirOpen))
        m.MenuFile10.PerformClick()
        f = OpenForm(Of ElMa3DDat5)()
        f.TextBox1.Text = "1.1" : f.TextBox2.Text = "2"
        f.TextBox3.Text = "0" : f.TextBox4.Text = "0" : f.TextBox5.Text = "0"
        f.TextBox6.Text = "1"
        Answers.Enqueue(MsgBoxResult.No)
        f.Button1.PerformClick()
        DataCheck(0, num)
        Assert.Equal(0, num)
        CloseAll()
    End Sub

    ' Job 23: with unsaved changes, answering No keeps the program running.
    <Fact>
    Public Sub EndAsksFirst()
        Dim m = Menu()
        Begin()
        KdataChange = 1
        Answers.Enqueue(MsgBoxResult.No)
        m.MenuEnd.PerformClick()
        Assert.True(Said("データ変更の警告|"))
        Assert.Equal(1, KdataChange)
        Assert.False(m.IsDisposed)
        m.Dispose()
    End Sub
End Class
