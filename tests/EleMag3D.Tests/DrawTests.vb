Public Class DrawTests
    ' Opens 構造の作画 from the menu on plates.dat.
    Friend Shared Function OpenDraw(ByVal m As ElMa3DMenu) As ElMa3DDraw
        Load(Data("plates.dat", DirOpen))
        m.MenuFile5.PerformClick()
        Return OpenForm(Of ElMa3DDraw)()
    End Function

    ' Job 7: the model is drawn, and a plane cut at z = 0.5 keeps the upper half.
    <Fact>
    Public Sub DrawAndPlaneCut()
        Dim m As New ElMa3DMenu
        m.Show()
        Begin()
        Dim f As ElMa3DDraw = OpenDraw(m)
        Assert.NotNull(f.PictureBox1.Image)
        f.Button9.PerformClick()
        Dim c As E3DPlaneCut = OpenForm(Of E3DPlaneCut)()
        c.RadioButton3.Checked = True
        Assert.Equal("（0 ～ 1）", c.Label3.Text)
        c.TextBox1.Text = "0.5"
        c.TextBox2.Text = "0"
        c.RadioButton4.Checked = True
        c.Button1.PerformClick()
        Assert.True(c.IsDisposed)
        For i As Integer = 1 To 16
            Assert.Equal(If(i > 8, 1, 0), KdrawElem(i))
        Next
        Activate(f)
        Assert.Equal(0, KE3DCut(1))

        ' A cut that leaves nothing to draw changes nothing.
        f.Button9.PerformClick()
        c = OpenForm(Of E3DPlaneCut)()
        Assert.Equal(".5", c.TextBox1.Text)
        c.TextBox1.Text = "2"
        c.Button1.PerformClick()
        Assert.True(Said("表示する要素がありません！"))
        Assert.Equal(0, KE3DCut(1))
        Assert.Equal(8, KdrawElem.Sum())
        f.Button10.PerformClick()
        Assert.NotNull(OpenForm(Of MouseShift)())
        CloseAll()
    End Sub
End Class
