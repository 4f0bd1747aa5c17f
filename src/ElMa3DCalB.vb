''' <summary>
''' Runs a list of input data files through ElMa3DCal4 one after another (KindBatch = 1), each
''' with the result file named after it and the same NKmax, EpsCalc and KMenv.
''' </summary>
Public Class ElMa3DCalB

    ''' <summary>
    ''' Label5 shows progress, so it stays hidden until Button1 starts the batch.
    ''' </summary>
    Private Sub ElMa3DCalB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label5.Visible = False
        ElMa3DCalc.CalcCondDisp(TextBox3, TextBox4, TextBox5)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, n, nk As Integer
        Dim fex As String = ""
        Dim msg As String
        Dim done As String = ""
        Dim skip As String = ""
        n = ListBox1.Items.Count
        If n < 1 Then
            MsgBox("入力データファイルが指定されていません！", , "ファイル指定エラー")
            Exit Sub
        End If
        If Not ElMa3DCalc.CalcCondSet(TextBox3, TextBox4, TextBox5) Then Exit Sub
        ' CalcDataIn sets NKmax to 1 for KindField 0 and 3. The value read from the boxes is
        ' therefore kept in nk and put back into NKmax before each file is loaded.
        nk = NKmax
        Label5.Visible = True
        For i = 1 To n
            Label5.Text = "計算実行中！　" & LTrim(Str(i)) & "／" & LTrim(Str(n)) & "ファイル目"
            Label5.Refresh()
            Fm = ListBox1.Items(i - 1)
            FileName(Fm, fex)
            Fy = fex & ".rep"
            NKmax = nk
            msg = ElMa3DCalc.CalcDataIn()
            ' Nmat is only known once a model is loaded, so KMenv's upper bound is checked here
            ' for each file. A file that fails any check is listed with its message and skipped.
            If msg = "" And KMenv > Nmat Then msg = "環境材料番号が正しくありません！"
            If msg <> "" Then
                skip = skip & Cr & Fm & "  " & msg
                Continue For
            End If
            ' Kfinish is shared with ElMa3DCal4. Clearing it before each window opens keeps the
            ' wait loop from seeing the previous file's finish.
            Kfinish = 0
            Dim aa As New ElMa3DCal4
            aa.Show()
            ' A window closed before the end leaves Kfinish at 0.
            Do While Kfinish = 0 And Not aa.IsDisposed
                ' DoEvents keeps the form's messages running, ElMa3DCal4's included, while this
                ' handler waits.
                Application.DoEvents()
            Loop
            If Kfinish = 1 Then
                done = done & Cr & Fy
            Else
                skip = skip & Cr & Fm
            End If
        Next
        ' After the loop, Fm and Fy hold the last file in the list, whether it ran or was skipped.
        TmpFileOut()
        msg = "計算が終了しました。" & Cr & "［解析結果ファイル］" & done
        If skip <> "" Then msg = msg & Cr & "［計算しなかったファイル］" & skip
        MsgBox(msg, , "計算確認")
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.ShowDialog()
        ' FileNames holds every file picked, and they are appended to what is already listed. A
        ' file added twice is run twice.
        If KfileOK > 0 Then ListBox1.Items.AddRange(OpenFileDialog1.FileNames)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' SelectedIndex is -1 when nothing is selected, and then nothing is removed.
        If ListBox1.SelectedIndex >= 0 Then ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
