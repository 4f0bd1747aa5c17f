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
        m.MenuFile7.PerformClick()
        Dim f As ElMa3DDat9 = OpenForm(Of ElMa3DDat9)()
        f.TextBox1.Text = f1
        f.TextBox2.Text = f2
        f.RadioButton1.Checked = True
        Answers.Enqueue(MsgBoxResult.Yes)
        f.Button1.PerformClick()
        Assert.Equal(32, Nelem)
        Assert.Equal(261, Npoint)
        Assert.NotNull(OpenForm(Of AnalDat6)())
        Dim num As Integer
        DataCheck(0, num)
        Assert.Equal(0, num)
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
