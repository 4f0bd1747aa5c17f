''' <summary>
''' Settings of the contour figure: reads the chosen variable Kvalue of every node from the result
''' file Fy into Tu, sets NDisp, VdispMin, VdispMax, Kcolorfill and KcontourPoint and opens
''' ElMa3DPos3.
''' </summary>
Public Class ElMa3DPos1

    Private Sub ElMa3DPos1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Text = Title
        ' The variables in the order of the result file, with the labels that ElMa3DPos3 shows.
        Select Case KindField
            Case 0
                ComboBox1.Items.AddRange(New String() {"電位", "電束密度Ｄx", "電束密度Ｄy", "電束密度Ｄz", "全電束密度"})
            Case 1
                ComboBox1.Items.AddRange(New String() {"磁位", "磁束密度Ｂx", "磁束密度Ｂy", "磁束密度Ｂz", "全磁束密度"})
            Case 2
                ComboBox1.Items.AddRange(New String() {"Ａx", "Ａy", "Ａz", "Ａ絶対値", "磁束密度Ｂx", "磁束密度Ｂy", "磁束密度Ｂz", "全磁束密度"})
            Case Else
                ComboBox1.Items.AddRange(New String() {"Ａx絶対値", "Ａy絶対値", "Ａz絶対値", "全Ａ絶対値", "電位絶対値", "Ｂx絶対値", "Ｂy絶対値", "Ｂz絶対値", "全Ｂ絶対値", "渦Ｊx絶対値", "渦Ｊy絶対値", "渦Ｊz絶対値", "全渦Ｊ絶対値"})
        End Select
        ' NDisp 0 means the figure has not been set yet: 10 divisions, filled bands.
        If NDisp = 0 Then
            NDisp = 10
            Kcolorfill = 1
        End If
        TextBox1.Text = LTrim(Str(NDisp))
        If Kcolorfill > 0 Then
            RadioButton2.Checked = True
        Else
            RadioButton1.Checked = True
        End If
        If KcontourPoint > 0 Then
            RadioButton4.Checked = True
        Else
            RadioButton3.Checked = True
        End If
        ComboBox1.SelectedIndex = Kvalue - 1
    End Sub

    ''' <summary>
    ''' Reads variable Kvalue of every node from Fy into Tu(1..Npoint). The node rows follow the
    ''' block heading and one header line; KindField 2 and 3 split the variables into the blocks
    ''' 出力１ to 出力３. False, after a message, when the file cannot be read.
    ''' </summary>
    Private Function TuRead() As Boolean
        Dim buf, lab As String
        Dim col, j As Integer
        col = Kvalue
        lab = "＊＊ 節点の計算出力 ＊＊"
        Select Case KindField
            Case 2
                lab = "出力１"
                If Kvalue > 4 Then lab = "出力２" : col = Kvalue - 4
            Case 3
                lab = "出力１"
                If Kvalue > 9 Then
                    lab = "出力３" : col = Kvalue - 9
                ElseIf Kvalue > 5 Then
                    lab = "出力２" : col = Kvalue - 5
                End If
        End Select
        ReDim Tu(Npoint)
        Try
            Dim fr As New IO.StreamReader(Fy)
            Do
                buf = fr.ReadLine()
                If buf Is Nothing Then Throw New IO.EndOfStreamException()
            Loop Until buf = lab
            buf = fr.ReadLine()
            For j = 1 To Npoint
                Tu(j) = CSng(fr.ReadLine().Split(","c)(col))
            Next j
            fr.Close()
        Catch ex As Exception
            MsgBox("解析結果ファイルを読み込めません！", , "ファイルエラー")
            Return False
        End Try
        Return True
    End Function

    ' Choosing a variable fills the range with its minimum and maximum.
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim j As Integer
        Dim vmin, vmax As Single
        Kvalue = ComboBox1.SelectedIndex + 1
        If Not TuRead() Then Exit Sub
        vmin = Tu(1) : vmax = Tu(1)
        For j = 2 To Npoint
            If Tu(j) < vmin Then vmin = Tu(j)
            If Tu(j) > vmax Then vmax = Tu(j)
        Next j
        TextBox2.Text = LTrim(Str(vmin))
        TextBox3.Text = LTrim(Str(vmax))
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim nd As Integer = CInt(Val(TextBox1.Text))
        Dim v1 As Single = Val(TextBox2.Text)
        Dim v2 As Single = Val(TextBox3.Text)
        If nd < 1 Then
            MsgBox("等高線の分割数が正しくありません！", MsgBoxStyle.OkOnly, "データ入力エラー")
            Exit Sub
        End If
        If v1 >= v2 Then
            MsgBox("作画範囲の最小値、最大値が正しくありません！", MsgBoxStyle.OkOnly, "データ入力エラー")
            Exit Sub
        End If
        If Not TuRead() Then Exit Sub
        NDisp = nd
        VdispMin = v1
        VdispMax = v2
        If RadioButton2.Checked Then Kcolorfill = 1 Else Kcolorfill = 0
        If RadioButton4.Checked Then KcontourPoint = 1 Else KcontourPoint = 0
        Elem3DPrep()
        Dim aa As New ElMa3DPos3
        aa.Show()
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
