''' <summary>
''' Moves the whole structure model: rotates every node about the origin (z axis, then y, then x)
''' and then shifts it, through TmatrixCalA and ModelTrans. Only node coordinates change.
''' </summary>
Public Class AnalDat8

    Private Sub AnalDat8_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = "0" : TextBox2.Text = "0" : TextBox3.Text = "0"
        TextBox4.Text = "0" : TextBox5.Text = "0" : TextBox6.Text = "0"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim xs, ys, zs, xr, yr, zr As Single
        xs = Val(TextBox1.Text) : ys = Val(TextBox2.Text) : zs = Val(TextBox3.Text)
        xr = Val(TextBox4.Text) : yr = Val(TextBox5.Text) : zr = Val(TextBox6.Text)
        If xs = 0 And ys = 0 And zs = 0 And xr = 0 And yr = 0 And zr = 0 Then
            MsgBox("移動データの入力が不適です！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        TmatrixCalA(xs, ys, zs, xr, yr, zr)
        ModelTrans(Npoint, Xdata, Ydata, Zdata)
        KdataChange = 1
        AnalDat6.SaveAsk("構造モデルを移動しました。")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
