''' <summary>
''' Chooses the input data file Fm and the result file Fy, sets NKmax, EpsCalc and KMenv, loads
''' the model and hands over to ElMa3DCal4, whose Shown runs the analysis.
''' </summary>
Public Class ElMa3DCalc

    ''' <summary>
    ''' Shows NKmax, EpsCalc and KMenv in the three boxes; a value still 0 shows as 1, 0.001 and 0.
    ''' </summary>
    Friend Shared Sub CalcCondDisp(ByVal t1 As TextBox, ByVal t2 As TextBox, ByVal t3 As TextBox)
        t1.Text = LTrim(Str(IIf(NKmax > 0, NKmax, 1)))
        t2.Text = LTrim(Str(IIf(EpsCalc > 0, EpsCalc, 0.001)))
        t3.Text = LTrim(Str(KMenv))
    End Sub

    ''' <summary>
    ''' Reads NKmax, EpsCalc and KMenv from the three boxes. A wrong value is named in a message and
    ''' False returned; KMenv is checked against Nmat once the model is loaded.
    ''' </summary>
    Friend Shared Function CalcCondSet(ByVal t1 As TextBox, ByVal t2 As TextBox, ByVal t3 As TextBox) As Boolean
        Dim msg As String = ""
        NKmax = CInt(Val(t1.Text))
        EpsCalc = Val(t2.Text)
        KMenv = CInt(Val(t3.Text))
        If NKmax < 1 Then
            msg = "最大繰返し計算回数が正しくありません！"
        ElseIf EpsCalc <= 0 Then
            msg = "収束基準誤差率が正しくありません！"
        ElseIf KMenv < 0 Then
            msg = "環境材料番号が正しくありません！"
        End If
        If msg = "" Then Return True
        MsgBox(msg, MsgBoxStyle.OkOnly, "データ入力エラー")
        Return False
    End Function

    ''' <summary>
    ''' Loads Fm for a run. Returns the message for a file that cannot be read or loads no model
    ''' (DfileInputU returns early on a file that is not this program's), else "".
    ''' </summary>
    Friend Shared Function CalcDataIn() As String
        Nelem = 0 : Npoint = 0
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            Return "入力データファイルを読み込めません！"
        End Try
        If Nelem < 1 Or Npoint < 1 Then Return "構造データが入力されていません！"
        ' Only KindField 1 and 2 iterate.
        If KindField = 0 Or KindField = 3 Then NKmax = 1
        Return ""
    End Function

    Private Sub ElMa3DCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fex As String = ""
        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
        If Fm <> "" And Fy = "" Then
            FileName(Fm, fex)
            Fy = fex & ".rep"
        End If
        TextBox2.Text = Fy
        CalcCondDisp(TextBox3, TextBox4, TextBox5)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim msg As String
        Fm = TextBox1.Text
        Fy = TextBox2.Text
        Try
            Dim Fp As New IO.StreamReader(Fm)
            Fp.Close()
        Catch
            KfileOK = 0
            MsgBox("入力データファイルが開けません！", , "オープンエラー")
            Exit Sub
        End Try
        If Fy = "" Then
            MsgBox("解析結果ファイルが指定されていません！", , "ファイル指定エラー")
            Exit Sub
        End If
        If Not CalcCondSet(TextBox3, TextBox4, TextBox5) Then Exit Sub
        msg = CalcDataIn()
        If msg <> "" Then
            MsgBox(msg, , "ファイルエラー")
            Exit Sub
        End If
        If KMenv > Nmat Then
            MsgBox("環境材料番号が正しくありません！", MsgBoxStyle.OkOnly, "データ入力エラー")
            Exit Sub
        End If
        TmpFileOut()
        ' ElMa3DCal4 runs the whole analysis once it is shown, pumping messages as it goes.
        Me.Hide()
        Dim aa As New ElMa3DCal4
        aa.Show()
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim fex As String = ""
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = TextBox1.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                FileName(Fm, fex)
                Fy = fex & ".rep"
                TextBox2.Text = Fy
            End If
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        KfileOK = 0
        SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|計算結果ファイル(*.rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = TextBox2.Text
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = SaveFileDialog1.FileName
            TextBox2.Text = Fy
        End If
    End Sub

    Private Sub FileDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
