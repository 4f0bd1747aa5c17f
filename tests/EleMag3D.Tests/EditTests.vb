''' <summary>
''' Each test drives one editing form through the menu, as a user would, then checks the shared
''' model arrays that the form changed. A test first calls Begin and loads plates.dat or layers.dat,
''' and reaches each form with OpenForm after a PerformClick. Any message-box reply is queued in
''' Answers before the click that raises the box, and Said checks which message was shown. A Yes
''' reply opens the AnalDat6 save form, and SetsBothPlates then saves and solves the edited model.
''' </summary>
Public Class MoveTests
    ' Opens 構造モデルの移動 from the menu on plates.dat, enters the six values and presses 設定.
    Private Shared Function Move(ByVal m As ElMa3DMenu, ParamArray v() As String) As AnalDat8
        m.MenuFile6.PerformClick()
        Dim f As AnalDat8 = OpenForm(Of AnalDat8)()
        ' The boxes take v in order, so v needs at least six values: the shift is v(0) to v(2) and
        ' the rotation v(3) to v(5), which is why 90° is passed last.
        Dim boxes = {f.TextBox1, f.TextBox2, f.TextBox3, f.TextBox4, f.TextBox5, f.TextBox6}
        For i As Integer = 0 To 5
            boxes(i).Text = v(i)
        Next
        f.Button1.PerformClick()
        Return f
    End Function

    ' Job 8: a shift moves every node, a rotation of 90° about z turns x into y, zeros do nothing.
    <Fact>
    Public Sub MovesAndRotates()
        Dim m As New ElMa3DMenu
        m.Show()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim x0 = Xdata.Clone(), y0 = Ydata.Clone(), z0 = Zdata.Clone()
        ' Six zeros give an input error: the form stays open and KdataChange stays 0.
        Dim f As AnalDat8 = Move(m, "0", "0", "0", "0", "0", "0")
        Assert.True(Said("入力エラー|"))
        Assert.False(f.IsDisposed)
        Assert.Equal(0, KdataChange)
        f.Dispose()

        ' The reply is queued before Move because the box after 設定 takes it; with No, no save form
        ' follows.
        Answers.Enqueue(MsgBoxResult.No)
        Move(m, "1", "0", "0", "0", "0", "0")
        Assert.Equal(1, KdataChange)
        For n As Integer = 1 To Npoint
            ' The five-digit precision allows for rounding of the Single sum x0 + 1.
            Assert.Equal(x0(n) + 1.0F, Xdata(n), 5)
            Assert.Equal(y0(n), Ydata(n))
            Assert.Equal(z0(n), Zdata(n))
        Next

        ' Reloading makes the rotation start from the unshifted coordinates in x0.
        Load(Data("plates.dat", d))
        Answers.Enqueue(MsgBoxResult.Yes)
        Move(m, "0", "0", "0", "0", "0", "90")
        ' Node p starts at x = 1, y = 0, so a 90° turn about z takes it to x = 0, y = 1.
        Dim p As Integer = Enumerable.Range(1, Npoint).First(Function(n) x0(n) = 1 And y0(n) = 0)
        Assert.Equal(0.0F, Xdata(p), 5)
        Assert.Equal(1.0F, Ydata(p), 5)
        Assert.Equal(z0(p), Zdata(p), 5)
        ' The Yes reply queued above opened the save form.
        Assert.NotNull(OpenForm(Of AnalDat6)())
        CloseAll()
    End Sub
End Class

Public Class DeleteTests
    ' Job 14: deleting the top layer of plates.dat leaves a consistent smaller model.
    <Fact>
    Public Sub DeletesTopLayer()
        Dim m As New ElMa3DMenu
        m.Show()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        Dim z0 = Zdata.Clone()
        ' Nodes at z ≤ 0.75 survive, because the top layer's nodes above that are used by no other
        ' element.
        Dim kept As Integer = Enumerable.Range(1, Npoint).Count(Function(n) z0(n) <= 0.75)
        m.MenuFile11.PerformClick()
        Dim f As Elem3Del1 = OpenForm(Of Elem3Del1)()
        ' A range given as 16 to 13 is refused, and the model keeps all 16 elements.
        f.TextBox1.Text = "16"
        f.TextBox2.Text = "13"
        f.Button1.PerformClick()
        Assert.True(Said("要素削除のデータが正しくありません！"))
        Assert.Equal(16, Nelem)

        Answers.Enqueue(MsgBoxResult.No)
        ' Elements 13 to 16 are removed, leaving 16 - 4 = 12.
        f.TextBox1.Text = "13"
        f.TextBox2.Text = "16"
        f.Button1.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal(12, Nelem)
        Assert.Equal(kept, Npoint)
        Assert.True(Enumerable.Range(1, Npoint).All(Function(n) Zdata(n) <= 0.75F))
        ' Only the bottom-plate rows remain, each at z = 0 with a fixed value of 0.
        Assert.Equal(21, NboundP)
        For i As Integer = 1 To NboundP
            Assert.Equal(0.0F, Zdata(NrestP(i)))
            Assert.Equal(0.0F, VdirectP(i, 1))
        Next
        Dim num As Integer
        ' A count of 0 from DataCheck means the reduced model passes the check.
        DataCheck(0, num)
        Assert.Equal(0, num)
        Assert.Equal(1, KdataChange)
        CloseAll()
    End Sub

    ' Face conditions follow their element: deleting element 1 of layers.dat keeps the top face
    ' row, now of element 1.
    <Fact>
    Public Sub KeepsFaceRowsRenumbered()
        Begin()
        Load(Data("layers.dat", DirOpen))
        Dim f As New Elem3Del1
        f.Show()
        f.TextBox1.Text = "1"
        f.TextBox2.Text = "1"
        Answers.Enqueue(MsgBoxResult.No)
        f.Button1.PerformClick()
        ' The one face row left now refers to the renumbered element 1, with its value of 100
        ' kept.
        Assert.Equal(1, NboundS)
        Assert.Equal(1, NrestS(1, 1))
        Assert.Equal(1, NrestS(1, 2))
        Assert.Equal(100.0F, VdirectS(1, 1))
        Assert.Equal(20, Npoint)
    End Sub
End Class

Public Class BoundaryPlaneTests
    ' Sets a fixed value on one outer plane through the form, as the menu opens it.
    Private Shared Sub SetPlane(ByVal m As ElMa3DMenu, ByVal plane As Integer, ByVal v As String, ByVal answer As MsgBoxResult)
        m.MenuBoundS.PerformClick()
        Dim f As ElMa3DDat7 = OpenForm(Of ElMa3DDat7)()
        f.RadioButton1.Checked = True
        ' The button is named by plane + 2, so plane 5 checks RadioButton7.
        CType(f.GroupBox2.Controls("RadioButton" & (plane + 2)), RadioButton).Checked = True
        f.TextBox1.Text = "1"
        f.TextBox2.Text = v
        Answers.Enqueue(answer)
        f.Button1.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

    ' Job 10: both plates set as face conditions give the linear potential again.
    <Fact>
    Public Sub SetsBothPlates()
        Dim m As New ElMa3DMenu
        m.Show()
        Dim d As String = Begin()
        Load(Data("plates.dat", d))
        ' Clearing the node conditions leaves the face rows as the only conditions of the plates.
        NboundP = 0 : NboundPb = 0
        ReDim NrestP(0) : ReDim JdirectP(0, 4) : ReDim VdirectP(0, 4)
        SetPlane(m, 5, "7", MsgBoxResult.No)
        Assert.Equal(4, NboundS)
        SetPlane(m, 6, "100", MsgBoxResult.No)
        Assert.Equal(8, NboundS)
        For i As Integer = 1 To 8
            ' The first four rows are face 2 of elements 1 to 4; the last four are face 1 of
            ' elements 13 to 16.
            Assert.Equal(If(i <= 4, 2, 1), NrestS(i, 2))
            Assert.Equal(If(i <= 4, NrestS(i, 1) <= 4, NrestS(i, 1) >= 13), True)
        Next
        Dim f As String = Path.Combine(d, "faces.dat")
        ' Setting plane 5 again replaces its value of 7 with 0 and adds no rows.
        SetPlane(m, 5, "0", MsgBoxResult.Yes)
        Assert.Equal(8, NboundS)
        ' Saving to faces.dat and solving it checks that the face rows give the linear potential.
        Dim a As AnalDat6 = OpenForm(Of AnalDat6)()
        a.TextBox1.Text = f
        a.Button1.PerformClick()
        CalcTests.Solve(f)
        Dim v = CalcTests.NodeValues(Path.ChangeExtension(f, ".rep"))
        For n As Integer = 1 To Npoint
            Assert.InRange(v(n), 100 * Zdata(n) - 0.01, 100 * Zdata(n) + 0.01)
        Next
        CloseAll()
    End Sub
End Class
