''' <summary>
''' The analysis data file form: InOut = 0 loads the file in TextBox1, InOut = 1 saves the model
''' to it. Either way the file becomes Fm and goes to the head of the recent-file list.
''' </summary>
Public Class AnalDat6

    ''' <summary>
    ''' After a change to the model: says what was done, asks whether to write the new data and,
    ''' on Yes, opens this form to save it.
    ''' </summary>
    Friend Shared Sub SaveAsk(ByVal done As String)
        If MsgBox(done & vbCrLf & "新しい構造データをファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認") = MsgBoxResult.Yes Then
            InOut = 1
            Dim f6 As New AnalDat6
            f6.Show()
        End If
    End Sub

    Private Sub AnalDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If InOut = 0 Then
            Label1.Text = "解析データファイルの読み込み"
        Else
            Label1.Text = "解析データファイルへの保存"
        End If
        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Fw As String = TextBox1.Text
        If InOut = 0 Then
            Try
                Dim Fp As New IO.StreamReader(Fw)
                Fp.Close()
            Catch
                KfileOK = 0
                MsgBox("構造ファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
                Exit Sub
            End Try
            ' DfileInputU returns without reading the counts from a file that is not this
            ' program's, so a Npoint still 0 afterwards means nothing was loaded.
            Dim nb As Integer = Npoint
            Npoint = 0
            Try
                DfileInputU(Fw)
            Catch ex As Exception
                MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End Try
            If Npoint < 1 Then
                Npoint = nb
                Exit Sub
            End If
        Else
            If Nelem < 1 Or Npoint < 1 Then
                MsgBox("構造データが入力されていません！", , "データエラー") : Exit Sub
            End If
            If Koption(1) > 0 And IO.File.Exists(Fw) Then
                IO.File.Copy(Fw, IO.Path.ChangeExtension(Fw, ".bak"), True)
            End If
            DfileOutU(Fw)
        End If
        Fm = Fw
        KdataChange = 0
        TmpFileOut()
        UFileA(0) = Fm
        UFileAddA()
        KnewUFileA = 1
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim dlg As FileDialog
        If InOut = 0 Then
            dlg = OpenFileDialog1
        Else
            dlg = SaveFileDialog1
            SaveFileDialog1.CreatePrompt = True
            SaveFileDialog1.OverwritePrompt = True
        End If
        KfileOK = 0
        dlg.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        dlg.FilterIndex = 2
        dlg.FileName = TextBox1.Text
        dlg.ShowDialog()
        If KfileOK > 0 Then TextBox1.Text = dlg.FileName
    End Sub

    Private Sub FileDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
