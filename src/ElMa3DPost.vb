''' <summary>
''' Form that takes an input data file and a results file, checks that both can be opened, loads the
''' input data, and then branches on KindPost to contour drawing, vector drawing, rounding of the
''' results file, or a display of its maximum-value block. The shared fields Fm and Fy hold the two
''' paths, which come from the text boxes, the file dialogs or TmpFileIn. KfileOK records whether a
''' dialog was confirmed: it is reset to 0 before each dialog and set to 1 only by the FileOk
''' handlers. KindField selects the results layout, which fixes how many node blocks, columns and
''' maximum-value rows each routine reads. Rounding runs in two steps: ResDataTreat derives
''' tolerance pairs from the maximum-value rows, and ResFileMakeU then writes a rounded copy of the
''' file using them.
''' </summary>
Public Class ElMa3DPost
    ''' <summary>
    ''' Builds CalcRes from the results file's title line and its maximum-value block, shows it, and
    ''' offers to put it on the clipboard.
    ''' </summary>
    Private Sub ResDataKeyDisp()
        Dim buf, Vline As String
        Dim ii, N As Integer
        Dim Fp As New IO.StreamReader(Fy)
        ' The first line is discarded and the second is taken as the title, so the results file
        ' must start with these two lines.
        buf = Fp.ReadLine
        Title = Fp.ReadLine
        CalcRes = Title
        ' The results file must contain this marker line; a file that ends before it is reported.
        Do
            buf = Fp.ReadLine()
        Loop Until buf Is Nothing OrElse buf = "＜最大値データ＞"
        If buf Is Nothing Then
            Fp.Close()
            MsgBox("解析結果ファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End If
        ' The marker line itself is kept in the displayed text, directly under the title.
        CalcRes = CalcRes + Cr + buf
        ' N is the number of lines shown after the marker, counting its two header lines: 10 for
        ' KindField 2 (2 headers plus 8 rows), 15 for KindField 3 (2 plus 13) and 7 otherwise (2
        ' plus 5), the same row counts ResDataTreat reads.
        Select Case KindField
            Case 2
                N = 10
            Case 3
                N = 15
            Case Else
                N = 7
        End Select
        For ii = 1 To N
            buf = Fp.ReadLine()
            CalcRes = CalcRes + Cr + buf
        Next
        CalcRes = CalcRes + Cr
        Fp.Close()
        Vline = CalcRes + Cr + Cr + "クリップボードにコピーしますか？"
        ' Only CalcRes is copied, so the trailing question is not part of the clipboard text.
        If MsgBox(Vline, vbYesNo, "解析結果の主要値表示") = MsgBoxResult.Yes Then
            Clipboard.SetData(DataFormats.Text, CalcRes)
        End If
    End Sub


    Private Sub ResDataTreat()
        Dim ii, N As Integer
        Dim rsig, RippM, ANum As Single
        Dim buf, Fbuf, Fout As String
        Dim MaxTolL(4), MaxTolR(4) As Integer
        Dim Maxvalue(4) As Single
        Dim LineBuf() As String
        ' Scales each maximum before RoundPrep; for example, a maximum of 2500 becomes rsig =
        ' 0.0025.
        ANum = 0.000001F
        buf = ""
        Dim Fp As New IO.StreamReader(Fy)
        ' Zeroed so that slots 3 and 4 stay 0 for layouts that fill only two maxima.
        Maxvalue(1) = 0
        Maxvalue(2) = 0
        Maxvalue(3) = 0
        Maxvalue(4) = 0
        Do
            buf = Fp.ReadLine()
        Loop Until buf Is Nothing OrElse buf = "＜最大値データ＞"
        If buf Is Nothing Then
            Fp.Close()
            MsgBox("解析結果ファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End If
        ' Skips the two header lines after the marker; ResFileMakeU copies these same two lines
        ' unchanged.
        buf = Fp.ReadLine
        buf = Fp.ReadLine
        ' Only chosen rows supply a maximum: rows 4 and 8 for KindField 2, rows 4, 5, 9 and 13 for
        ' KindField 3, and rows 1 and 5 otherwise. N becomes the number of tolerance groups that
        ' are filled.
        Select Case KindField
            Case 2
                For ii = 1 To 8
                    buf = Fp.ReadLine
                    LineBuf = buf.Split(","c)
                    ' Column 1 holds the value. Its magnitude is used, so a negative extreme such
                    ' as -3.2 gives 3.2.
                    RippM = Math.Abs(CSng(LineBuf(1)))
                    If ii = 4 Then Maxvalue(1) = RippM
                    If ii = 8 Then Maxvalue(2) = RippM
                Next ii
                N = 2
            Case 3
                For ii = 1 To 13
                    buf = Fp.ReadLine
                    LineBuf = buf.Split(","c)
                    RippM = Math.Abs(CSng(LineBuf(1)))
                    If ii = 4 Then Maxvalue(1) = RippM
                    If ii = 5 Then Maxvalue(2) = RippM
                    If ii = 9 Then Maxvalue(3) = RippM
                    If ii = 13 Then Maxvalue(4) = RippM
                Next ii
                N = 4
            Case Else
                For ii = 1 To 5
                    buf = Fp.ReadLine
                    LineBuf = buf.Split(","c)
                    RippM = Math.Abs(CSng(LineBuf(1)))
                    If ii = 1 Then Maxvalue(1) = RippM
                    If ii = 5 Then Maxvalue(2) = RippM
                Next ii
                N = 2
        End Select
        Fp.Close()
        ' Fills MaxTolL(ii) and MaxTolR(ii) for each group; these are later passed to ResFileMakeU
        ' as its kind and nx arrays.
        For ii = 1 To N
            rsig = Maxvalue(ii) * ANum
            RoundPrep(MaxTolL(ii), MaxTolR(ii), rsig)
        Next ii
        '-- 解析結果の書き込み --
        KfileOK = 0
        buf = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = buf & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        ' The suggested target is the results file itself, so by default the rounded output
        ' replaces the file it was read from.
        SaveFileDialog1.FileName = Fy
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        ' Cancelling leaves KfileOK at 0, so nothing is written.
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fout = SaveFileDialog1.FileName
            ' The output is built in a separate buffer file because Fy is still being read while
            ' ResFileMakeU writes, and Fout may be the same path.
            Fbuf = DirOpen & "ResFileBuf.dat"
            ResFileMakeU(Fy, Fbuf, MaxTolL, MaxTolR)
            ' ResFileMakeU deletes the buffer when the node marker is missing, so its absence here
            ' means the rounding failed.
            If Not IO.File.Exists(Fbuf) Then Exit Sub
            If IO.File.Exists(Fout) = True Then
                IO.File.Delete(Fout)
            End If
            IO.File.Copy(Fbuf, Fout)
            IO.File.Delete(Fbuf)
            buf = "端数処理した解析結果のファイル出力が終了しました。"
            MsgBox(buf, , "ファイル出力理完了")
        End If
    End Sub
    ''' <summary>
    ''' Copies fyy to fxx line by line, rounding the node-output values and the maximum-value rows.
    ''' Tolerance group g uses kind(g) and nx(g), indexed 1 to 4 as ResDataTreat filled them.
    ''' </summary>
    Private Sub ResFileMakeU(ByVal fyy As String, ByVal fxx As String,
                         ByVal kind() As Integer, ByVal nx() As Integer)
        '-- 計算結果ファイルの読み出し＆端数処理 --
        '-   端数処理値の書き込み   -
        Dim buf As String
        Dim ii, kk, im, kd As Integer
        Dim sbuf As Single
        Dim LineBuf() As String
        buf = ""
        Dim fp As New IO.StreamReader(fyy)
        Dim Fs As New IO.StreamWriter(fxx)
        ' Copies everything up to and including the node-output marker unchanged.
        Do
            buf = fp.ReadLine
            Fs.WriteLine(buf)
        Loop Until buf Is Nothing OrElse buf = "＊＊ 節点の計算出力 ＊＊"
        ' A file that ends before the node block is reported, and no copy is left.
        If buf Is Nothing Then
            fp.Close() : Fs.Close()
            IO.File.Delete(fxx)
            MsgBox("解析結果ファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End If
        ' One line after the marker is copied unchanged before the node rows begin.
        buf = fp.ReadLine
        Fs.WriteLine(buf)
        ' KindField 2 has two node blocks of 4 values each. KindField 3 has three blocks: one of 5
        ' values, whose fifth value uses group 2, then two of 4 values using groups 3 and 4. Any
        ' other layout has one block of 5 values.
        Select Case KindField
            Case 2
                buf = fp.ReadLine
                Fs.WriteLine(buf)
                For kk = 1 To Npoint
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    ' The row's own first column is replaced by its sequence number kk. Str gives
                    ' a positive number a leading space, so 7 becomes " 7".
                    buf = Str(kk)
                    For im = 1 To 4
                        sbuf = CSng(LineBuf(im))
                        RoundTreat(kind(1), nx(1), sbuf)
                        buf = buf + ",  " + Str(sbuf)
                    Next
                    Fs.WriteLine(buf)
                Next kk
                ' Three separator lines between node blocks are copied unchanged.
                For kd = 1 To 3
                    buf = fp.ReadLine
                    Fs.WriteLine(buf)
                Next kd
                For kk = 1 To Npoint
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    buf = Str(kk)
                    For im = 1 To 4
                        sbuf = CSng(LineBuf(im))
                        RoundTreat(kind(2), nx(2), sbuf)
                        buf = buf + ",  " + Str(sbuf)
                    Next
                    Fs.WriteLine(buf)
                Next kk
            Case 3
                buf = fp.ReadLine
                Fs.WriteLine(buf)
                For kk = 1 To Npoint
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    buf = Str(kk)
                    For im = 1 To 5
                        sbuf = CSng(LineBuf(im))
                        ' The first four values use group 1 and the fifth uses group 2.
                        If im < 5 Then
                            RoundTreat(kind(1), nx(1), sbuf)
                        Else
                            RoundTreat(kind(2), nx(2), sbuf)
                        End If
                        buf = buf + ",  " + Str(sbuf)
                    Next
                    Fs.WriteLine(buf)
                Next kk
                For kd = 1 To 3
                    buf = fp.ReadLine
                    Fs.WriteLine(buf)
                Next kd
                For kk = 1 To Npoint
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    buf = Str(kk)
                    For im = 1 To 4
                        sbuf = CSng(LineBuf(im))
                        RoundTreat(kind(3), nx(3), sbuf)
                        buf = buf + ",  " + Str(sbuf)
                    Next
                    Fs.WriteLine(buf)
                Next kk
                For kd = 1 To 3
                    buf = fp.ReadLine
                    Fs.WriteLine(buf)
                Next kd
                For kk = 1 To Npoint
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    buf = Str(kk)
                    For im = 1 To 4
                        sbuf = CSng(LineBuf(im))
                        RoundTreat(kind(4), nx(4), sbuf)
                        buf = buf + ",  " + Str(sbuf)
                    Next
                    Fs.WriteLine(buf)
                Next kk
            ' Unlike the other two layouts, there is no extra header line before the rows.
            Case Else
                For kk = 1 To Npoint
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    buf = Str(kk)
                    For im = 1 To 5
                        sbuf = CSng(LineBuf(im))
                        If im = 1 Then
                            RoundTreat(kind(1), nx(1), sbuf)
                        Else
                            RoundTreat(kind(2), nx(2), sbuf)
                        End If
                        buf = buf + ",  " + Str(sbuf)
                    Next
                    Fs.WriteLine(buf)
                Next kk
        End Select
        ' Copies the lines between the node blocks and the maximum-value marker, including the
        ' marker.
        Do
            buf = fp.ReadLine
            Fs.WriteLine(buf)
        Loop While buf <> "＜最大値データ＞"
        ' Copies the same two header lines that ResDataTreat skips.
        For ii = 1 To 2
            buf = fp.ReadLine
            Fs.WriteLine(buf)
        Next ii
        Select Case KindField
            Case 2
                For ii = 1 To 8
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    sbuf = CSng(LineBuf(1))
                    ' Rows 1 to 3 are rounded with group 1 and rows 5 to 7 with group 2. Rows 4
                    ' and 8, whose magnitudes set those tolerances in ResDataTreat, are written
                    ' unrounded.
                    If ii < 4 Then
                        RoundTreat(kind(1), nx(1), sbuf)
                    ElseIf ii > 4 And ii < 8 Then
                        RoundTreat(kind(2), nx(2), sbuf)
                    End If
                    kk = CInt(LineBuf(2))
                    buf = LineBuf(0) & ",  "
                    ' Pads the label to column 14 and the value field to column 34; for example,
                    ' "Amax,  " has length 7 and gets 7 spaces. A label longer than 12 characters
                    ' makes the count negative, which Space rejects.
                    buf = buf & Space(14 - Len(buf)) & Str(sbuf) & ",  "
                    buf = buf & Space(34 - Len(buf)) & Str(kk)
                    Fs.WriteLine(buf)
                Next ii
            Case 3
                For ii = 1 To 13
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    sbuf = CSng(LineBuf(1))
                    If ii < 4 Then
                        RoundTreat(kind(1), nx(1), sbuf)
                    ElseIf ii = 5 Then
                        RoundTreat(kind(2), nx(2), sbuf)
                    ElseIf ii > 5 And ii < 9 Then
                        RoundTreat(kind(3), nx(3), sbuf)
                    ElseIf ii > 9 And ii < 13 Then
                        RoundTreat(kind(4), nx(4), sbuf)
                    End If
                    kk = CInt(LineBuf(2))
                    buf = LineBuf(0) & ",  "
                    buf = buf & Space(14 - Len(buf)) & Str(sbuf) & ",  "
                    buf = buf & Space(34 - Len(buf)) & Str(kk)
                    Fs.WriteLine(buf)
                Next ii
            Case Else
                For ii = 1 To 5
                    buf = fp.ReadLine
                    LineBuf = buf.Split(","c)
                    sbuf = CSng(LineBuf(1))
                    ' Rows 2 to 4 are rounded with group 2. Rows 1 and 5 keep their values but are
                    ' still reformatted.
                    If ii > 1 And ii < 5 Then
                        RoundTreat(kind(2), nx(2), sbuf)
                    End If
                    kk = CInt(LineBuf(2))
                    buf = LineBuf(0) & ",  "
                    buf = buf & Space(14 - Len(buf)) & Str(sbuf) & ",  "
                    buf = buf & Space(34 - Len(buf)) & Str(kk)
                    Fs.WriteLine(buf)
                Next ii
        End Select
        ' One further line after the maximum-value rows is copied before both files are closed.
        buf = fp.ReadLine
        Fs.WriteLine(buf)
        fp.Close()
        Fs.Close()
    End Sub

    ''' <summary>
    ''' Checks both files, loads the input data, saves the file information, and dispatches on
    ''' KindPost; the form closes afterwards in most paths.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object,
     ByVal e As System.EventArgs) Handles Button1.Click
        '-- 指定されたファイルのオープン --
        Fm = TextBox1.Text
        Fy = TextBox2.Text
        Dim Fw, buf As String
        Dim N, nerr As Integer
        ' Each path is opened and closed at once only to confirm it can be read; the message names
        ' which of the two files failed.
        For N = 1 To 2
            If N = 1 Then Fw = Fm Else Fw = Fy
            Try
                Dim Fp As New IO.StreamReader(Fw)
                Fp.Close()
            Catch
                If N = 1 Then Fw = "入力" Else Fw = "結果"
                KfileOK = 0
                Fw = Fw & "データファイルが開けません！"
                MsgBox(Fw, , "オープンエラー")
                Exit Sub
            End Try
        Next
        '-- 入力データファイルの読み込み --
        nerr = 0
        ' Any exception while loading the input data is turned into nerr = -1, which aborts with a
        ' message.
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            nerr = -1
        End Try
        If nerr < 0 Then
            KfileOK = 0
            buf = "入力データファイルを読み込めません！"
            MsgBox(buf, , "ファイルエラー")
            Exit Sub
        End If
        '-- ファイル情報の登録 --
        TmpFileOut()
        '-- 各種後処理へ --
        Select Case KindPost
            Case 1
                Kvalue = 1
                Dim ElMa3DPos1 As New ElMa3DPos1()
                ElMa3DPos1.Show()
            Case 2
                ' KindField 3 results are complex, so no vector plot is offered for them.
                If KindField = 3 Then
                    Fw = "準定常電磁界（渦電流）では、複素数となるため、"
                    Fw = Fw & vbCrLf
                    Fw = Fw & "ベクトル図は作画できません！"
                    MsgBox(Fw, , "ファイル指定エラー")
                    Exit Select
                End If
                Elem3DPrep()
                Kvalue = 1
                If KindField = 2 Then
                    Fw = "ベクトル図の作画変数を番号指定してください。"
                    Fw = Fw & Cr
                    Fw = Fw & "1)ベクトルポテンシャルＡ    2)磁束密度"
                    Try
                        buf = InputBox(Fw, "作画変数の指定")
                        ' An empty entry or a cancelled box leaves the sub before Close, so the
                        ' form stays open.
                        If buf = "" Then Exit Sub
                        N = CInt(Val(buf))
                    Catch
                        N = -1
                    End Try
                    If N > 0 And N < 3 Then
                        Kvalue = N
                    Else
                        N = -1
                    End If
                End If
                ' For layouts other than KindField 2, N still holds 3 from the earlier For loop,
                ' so this test passes. An out-of-range choice sets N to -1, and no plot window
                ' opens.
                If N > 0 Then
                    Dim ElMa3DPos6 As New ElMa3DPos6()
                    ElMa3DPos6.Show()
                End If
            Case 3
                ResDataTreat()
            Case 4
                ResDataKeyDisp()
        End Select
        ' Closes this form after any branch that did not exit early, including the refused vector
        ' case.
        Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object,
    ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object,
    ByVal e As System.EventArgs) Handles Button3.Click
        '/ 入力データファイル指定 /
        Dim fex As String
        fex = ""
        ' Cleared so that only a confirmed dialog, via OpenFileDialog1_FileOk, updates the paths.
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                FileName(Fm, fex)
                ' Choosing a new input file also resets the results path to the name derived from
                ' fex with ".rep" appended.
                Fy = fex & ".rep"
                TextBox2.Text = Fy
            End If
        End If
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object,
     ByVal e As System.EventArgs) Handles Button4.Click
        '/ 解析結果ファイル指定 /
        KfileOK = 0
        Dim Fbox As String
        Fbox = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        OpenFileDialog1.Filter = Fbox & "rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        ' Starts the dialog at the current results path when one is set.
        If TextBox2.Text <> "" Then OpenFileDialog1.FileName = TextBox2.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = OpenFileDialog1.FileName
            TextBox2.Text = Fy
        End If
    End Sub
    Private Sub ElMa3DPost_Load(ByVal sender As System.Object,
            ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fex As String
        fex = ""
        Select Case KindPost
            Case 1
                Label1.Text = "等高線図の作成"
            Case 2
                Label1.Text = "ベクトル図の作成"
            Case 3
                Label1.Text = "解析結果の端数処理"
            Case 4
                Label1.Text = "解析結果の主要値表示"
        End Select
        ' When no input path is set, the saved file information is loaded through TmpFileIn first.
        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
        ' A results path is derived only when none is set, so an earlier choice of Fy is kept.
        If Fm <> "" And Fy = "" Then
            FileName(Fm, fex)
            Fy = fex & ".rep"
        End If
        TextBox2.Text = Fy
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object,
            ByVal e As System.ComponentModel.CancelEventArgs) _
            Handles OpenFileDialog1.FileOk
        ' Raised only when the user confirms a file, so this is the only route by which KfileOK
        ' becomes 1 for the open dialogs.
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object,
            ByVal e As System.ComponentModel.CancelEventArgs) _
            Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
