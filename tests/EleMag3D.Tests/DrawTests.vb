Public Class DrawTests
    ' A zoom frame dragged left and up past the press point and back still starts there; a plain
    ' click leaves both corners where it is; a middle click without a move after a pan pans by
    ' nothing.
    Friend Shared Sub DragsKeepTheirStart(ByVal f As Form, ByVal p As PictureBox)
        Mouse(p, "OnMouseDown", MouseButtons.Left, 100, 100)
        Mouse(p, "OnMouseMove", MouseButtons.Left, 50, 50)
        Mouse(p, "OnMouseMove", MouseButtons.Left, 150, 150)
        Assert.Equal({100.0F, 100.0F, 150.0F, 150.0F}, {Xmouse(1), Ymouse(1), Xmouse(2), Ymouse(2)})
        Answers.Enqueue(MsgBoxResult.No)
        Mouse(p, "OnMouseUp", MouseButtons.Left, 150, 150)
        Mouse(p, "OnMouseDown", MouseButtons.Left, 80, 90)
        Assert.Equal({80.0F, 90.0F}, {Xmouse(2), Ymouse(2)})
        Answers.Enqueue(MsgBoxResult.No)
        Mouse(p, "OnMouseUp", MouseButtons.Left, 80, 90)
        Dim xmove = f.GetType().GetField("Xmove", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Mouse(p, "OnMouseDown", MouseButtons.Middle, 100, 100)
        Mouse(p, "OnMouseMove", MouseButtons.Middle, 150, 100)
        Mouse(p, "OnMouseUp", MouseButtons.Middle, 150, 100)
        Dim x As Single = xmove.GetValue(f)
        Mouse(p, "OnMouseDown", MouseButtons.Middle, 200, 200)
        Mouse(p, "OnMouseUp", MouseButtons.Middle, 200, 200)
        Assert.Equal(x, CSng(xmove.GetValue(f)))
    End Sub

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
        DragsKeepTheirStart(f, f.PictureBox1)
        CloseAll()
    End Sub
End Class

Public Class DataSetTests
    ' Job 7's data setting: a right click on a face in データ設定モード opens the chooser, and the
    ' material stored through ElMa3DDraw2 reaches NumMat.
    <Fact>
    Public Sub SetsMaterialOfPickedElement()
        Dim m As New ElMa3DMenu
        m.Show()
        Begin()
        Dim f As ElMa3DDraw = DrawTests.OpenDraw(m)
        f.CheckBox6.Checked = True
        Dim p As PictureBox = f.PictureBox1
        Mouse(p, "OnMouseDown", MouseButtons.Right, p.Width \ 4, p.Height \ 2)
        Assert.True(KmouseElem > 0)
        Dim c As ElMa3DDraw1 = OpenForm(Of ElMa3DDraw1)()
        Assert.NotNull(c)
        c.RadioButton1.Checked = True
        c.Button1.PerformClick()
        Dim g As ElMa3DDraw2 = OpenForm(Of ElMa3DDraw2)()
        Assert.NotNull(g)
        Assert.Equal(KmouseElem, CInt(Val(g.DataGrid1.Rows(0).Cells(0).Value)))
        g.DataGrid1.Rows(0).Cells(1).Value = "2"
        g.Button1.PerformClick()
        Assert.Equal(2, NumMat(KmouseElem))
        Assert.Equal(2, Nmat)
        CloseAll()
    End Sub

    ' A Ctrl-rectangle round the whole picture selects its nodes; an empty one selects nothing.
    <Fact>
    Public Sub SelectsNodesInRectangle()
        Dim m As New ElMa3DMenu
        m.Show()
        Begin()
        Dim f As ElMa3DDraw = DrawTests.OpenDraw(m)
        Dim p As PictureBox = f.PictureBox1
        For Each r In {New Drawing.Rectangle(1, 1, p.Width - 3, p.Height - 3), New Drawing.Rectangle(2, 2, 3, 3)}
            Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.ControlKey))
            Mouse(p, "OnMouseDown", MouseButtons.Left, r.Left, r.Top)
            Mouse(p, "OnMouseMove", MouseButtons.Left, r.Right, r.Bottom)
            Mouse(p, "OnMouseUp", MouseButtons.Left, r.Right, r.Bottom)
            Assert.Equal(1, KDrawDatMod)
            Dim c As ElMa3DDraw1 = OpenForm(Of ElMa3DDraw1)()
            c.RadioButton2.Checked = True
            c.Button1.PerformClick()
            If r.Width > 3 Then
                Assert.True(KAppPoint.Sum() > 0)
                OpenForm(Of ElMa3DDraw2)().Dispose()
            Else
                Assert.True(Said("設定する節点がありません！"))
                Assert.False(c.IsDisposed)
                c.Dispose()
            End If
            Activate(f)
        Next
        CloseAll()
    End Sub
End Class
