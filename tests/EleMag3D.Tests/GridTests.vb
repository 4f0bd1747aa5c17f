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
        OpenForm(Of ElMa3DDat1)().Button1.PerformClick()
        Dim f As ElMa3DDat2 = OpenForm(Of ElMa3DDat2)()
        Dim g As DataGridView = f.DataGrid1
        Assert.Equal(22, g.Columns.Count)
        Assert.Equal("材料番号", g.Columns(1).HeaderText)
        Assert.Equal(16, g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Assert.True(g.Columns(21).Width > 0)
        g.Rows(0).Cells(1).Value = "2"
        ClickGrid(g)
        f.Button1.PerformClick()
        Assert.Equal(2, NumMat(1))
        Assert.Equal(1, NumMat(2))
        Assert.Equal(1, KdataChange)
        ' Nodes, materials and node conditions follow, then the counts form again.
        Assert.Equal(Npoint, g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        f.Button1.PerformClick()
        f.Button1.PerformClick()
        Assert.Equal(NboundP, g.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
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

    ' The material table of a magnetostatic model binds.
    <Fact>
    Public Sub MaterialTableBinds()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim f1 As New ElMa3DDat1
        f1.Show()
        f1.RadioButton2.PerformClick()
        Dim f As New ElMa3DDat4
        f.Show()
        Assert.Equal(3, f.DataGrid1.Columns.Count)
        Assert.Equal("0", Trim(f.DataGrid1.Rows(0).Cells(0).Value))
        CloseAll()
    End Sub
End Class
