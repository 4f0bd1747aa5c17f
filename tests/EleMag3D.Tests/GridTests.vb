Public Class GridTests
    ' Marks the grid as edited the way a click in it does.
    Friend Shared Sub ClickGrid(ByVal g As DataGridView)
        Mouse(g, "OnMouseUp", MouseButtons.Left, 5, 5)
    End Sub

    ' Job 6: the element table shows one row per element, and an edited material is stored.
    <Fact>
    Public Sub ElementTableEditsMaterial()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = d
        m.MenuFile1.PerformClick()
        ' A second material, for the bulk setting below.
        OpenForm(Of ElMa3DDat1)().TextBox4.Text = "2"
        OpenForm(Of ElMa3DDat1)().Button1.PerformClick()
        Dim f As ElMa3DDat2 = OpenForm(Of ElMa3DDat2)()
        Dim g As DataGridView = f.DataGrid1
        Assert.Equal(22, g.Columns.Count)
        Assert.Equal("材料番号", g.Columns(1).HeaderText)
        Assert.Equal(16, g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Assert.True(g.Columns(21).Width > 0)
        g.Rows(0).Cells(1).Value = "2"
        ClickGrid(g)
        ' Elements 3 to 4 set at once, the next prompt cancelled: the table shows and keeps them.
        For Each a As String In {"3", "4", "2", ""}
            Inputs.Enqueue(a)
        Next
        f.Button3.PerformClick()
        Assert.Equal("2", Trim(g.Rows(3).Cells(1).Value))
        f.Button1.PerformClick()
        Assert.Equal({2, 1, 2, 2, 1}, Enumerable.Range(1, 5).Select(Function(e) NumMat(e)).ToArray())
        Assert.Equal(1, KdataChange)
        ' Nodes, materials and node conditions follow, then the counts form again.
        Assert.Equal(Npoint, g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        ' A typed coordinate is kept when all are then multiplied.
        Dim y2 As Single = Ydata(2)
        g.Rows(0).Cells(1).Value = "5"
        ClickGrid(g)
        Inputs.Enqueue("2")
        f.Button3.PerformClick()
        Assert.Equal(10.0F, Xdata(1))
        Assert.Equal(2 * y2, Ydata(2))
        f.Button1.PerformClick()
        f.Button1.PerformClick()
        Assert.Equal(NboundP, g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        ' A row marked -1 above the paste point is dropped; the paste and its undo reach the row
        ' that was pointed at, now row 2.
        Dim kept As Integer() = Enumerable.Range(2, NboundP - 1).Select(Function(i) NrestP(i)).ToArray()
        Dim v3 As Single = VdirectP(3, 1)
        g.Rows(0).Cells(1).Value = "-1"
        ClickGrid(g)
        g.CurrentCell = g.Rows(2).Cells(3)
        Clipboard.SetText("55")
        f.Button5.PerformClick()
        Assert.Equal(kept, Enumerable.Range(1, NboundP).Select(Function(i) NrestP(i)).ToArray())
        Assert.Equal({v3, 55.0F}, {VdirectP(1, 1), VdirectP(2, 1)})
        f.Button6.PerformClick()
        Assert.Equal(kept, Enumerable.Range(1, NboundP).Select(Function(i) NrestP(i)).ToArray())
        Assert.Equal(v3, VdirectP(2, 1))
        f.Button1.PerformClick()
        Assert.True(f.IsDisposed)
        Answers.Enqueue(MsgBoxResult.Yes)
        OpenForm(Of ElMa3DDat1)().Button3.PerformClick()
        Assert.Equal(1, InOut)
        Assert.NotNull(OpenForm(Of AnalDat6)())
        Assert.Equal(2, NumMat(1))
        CloseAll()
        m.Dispose()
    End Sub

    ' A file of another element kind is refused and leaves that kind set; more elements entered
    ' then keep the nodes of the old ones.
    <Fact>
    Public Sub MoreElementsKeepTheirNodes()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim other As String = Path.Combine(d, "tetra.dat")
        File.WriteAllLines(other, File.ReadAllLines(Data("plates.dat", d)).Select(Function(l, i) If(i = 1, "要素種類（0:六面体、1:四面体）, 1", l)))
        Load(other)
        Assert.True(Said("六面体要素以外は使用できません！"))
        Dim f1 As New ElMa3DDat1
        f1.Show()
        f1.TextBox3.Text = "17"
        f1.Button1.PerformClick()
        Assert.Equal(31, NNelem(1, 1))
        Assert.Equal(105, NNelem(16, 20))
        ' The element table shows the material alone: a paste there and its undo reach it.
        Dim f As ElMa3DDat2 = OpenForm(Of ElMa3DDat2)()
        f.DataGrid1.CurrentCell = f.DataGrid1.Rows(0).Cells(1)
        Clipboard.SetText("2")
        f.Button5.PerformClick()
        Assert.Equal(2, NumMat(1))
        f.Button6.PerformClick()
        Assert.Equal(1, NumMat(1))
        CloseAll()
    End Sub

    ' Fills the grid from column 1, one space-separated row each, and goes on to the next table.
    Private Shared Sub Enter(ByVal f As ElMa3DDat2, ByVal rows As String())
        For r As Integer = 0 To rows.Length - 1
            Dim v As String() = rows(r).Split(" "c)
            For c As Integer = 0 To v.Length - 1
                f.DataGrid1.Rows(r).Cells(c + 1).Value = v(c)
            Next
        Next
        ClickGrid(f.DataGrid1)
        f.Button1.PerformClick()
    End Sub

    ' Job 6 from a fresh start, the kind left at 静電界: a one-element model is entered and saved,
    ' and it reads back and passes the check.
    <Fact>
    Public Sub EntersNewModel()
        Dim d As String = Begin()
        Dim m As New ElMa3DMenu
        m.Show()
        DirOpen = d
        m.MenuFile1.PerformClick()
        Dim f1 As ElMa3DDat1 = OpenForm(Of ElMa3DDat1)()
        f1.TextBox2.Text = "20" : f1.TextBox3.Text = "1" : f1.TextBox4.Text = "1" : f1.TextBox6.Text = "2"
        f1.Button1.PerformClick()
        Dim f As ElMa3DDat2 = OpenForm(Of ElMa3DDat2)()
        Enter(f, {"1 " & String.Join(" ", Enumerable.Range(1, 20))})
        Enter(f, {"0 0 1", ".5 0 1", "1 0 1", "1 .5 1", "1 1 1", ".5 1 1", "0 1 1", "0 .5 1",
                  "0 0 .5", "1 0 .5", "1 1 .5", "0 1 .5",
                  "0 0 0", ".5 0 0", "1 0 0", "1 .5 0", "1 1 0", ".5 1 0", "0 1 0", "0 .5 0"})
        Assert.Equal("静電界の材料データの入力", f.Label1.Text)
        Enter(f, {"8.854E-12 0"})
        Enter(f, {"1 2 1 0", "1 1 1 100"})
        Assert.True(f.IsDisposed)
        Answers.Enqueue(MsgBoxResult.Yes)
        OpenForm(Of ElMa3DDat1)().Button3.PerformClick()
        Dim a As AnalDat6 = OpenForm(Of AnalDat6)()
        a.TextBox1.Text = Path.Combine(d, "one.dat")
        a.Button1.PerformClick()
        Assert.True(Said("ファイル保存完了"))
        Nelem = 0 : DataMat(1, 1) = 0 : VdirectS(2, 1) = 0
        m.MenuFile0.PerformClick()
        a = OpenForm(Of AnalDat6)()
        a.TextBox1.Text = Path.Combine(d, "one.dat")
        a.Button1.PerformClick()
        Assert.Equal(1, Nelem)
        Assert.Equal(8.854E-12F, DataMat(1, 1))
        Assert.Equal(100.0F, VdirectS(2, 1))
        Assert.Equal(1, JdirectS(2, 1))
        m.MenuFile8.PerformClick()
        Assert.True(Said("データＯＫ|"))
        CloseAll()
        m.Dispose()
    End Sub

    ' The material table of a magnetostatic model binds. A paste in the permeability table is not
    ' undone into the current table that follows.
    <Fact>
    Public Sub MaterialTableBinds()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim f1 As New ElMa3DDat1
        f1.Show()
        f1.RadioButton3.PerformClick()
        Dim f As New ElMa3DDat4
        f.Show()
        Assert.Equal(3, f.DataGrid1.Columns.Count)
        Assert.Equal("0", Trim(f.DataGrid1.Rows(0).Cells(0).Value))
        f.DataGrid1.CurrentCell = f.DataGrid1.Rows(0).Cells(1)
        Clipboard.SetText("7")
        f.Button4.PerformClick()
        f.Button1.PerformClick()
        Assert.Equal("材料別の電流密度データの入力", f.Label1.Text)
        Dim jx As Object = f.DataGrid1.Rows(0).Cells(0).Value
        f.Button5.PerformClick()
        Assert.True(Said("貼り付けた材料番号が異なります！"))
        Assert.Equal(jx, f.DataGrid1.Rows(0).Cells(0).Value)
        CloseAll()
    End Sub
End Class
