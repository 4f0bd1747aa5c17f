''' <summary>
''' Edits the top-level sizes of a three-dimensional field analysis held in the shared ElMa3DCom
''' state: the title, the node, element and material counts, the boundary, flux and charge counts,
''' the frequency, the field kind and the boundary mode. Load fills the text boxes and records every
''' count as a baseline, kept in this form's private fields and in ElMa3DCom's *b members. SpecSet
''' reads the boxes back and sets KdataChange to 1 on any difference. For each count that grew, it
''' calls a routine that saves the old rows, ReDims the shared array and copies the rows back, and
''' then it makes the new values the baseline. The radio buttons change the field kind and boundary
''' mode at once, and the kind buttons reset the per-kind material arrays.
''' </summary>
Public Class ElMa3DDat1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Kindb through Nmatb hold the values seen at load or at the last SpecSet. SpecSet compares
    ''' against them to detect edits, and PDatSet and EDatSet read them as the old row counts to
    ''' keep.
    ''' </summary>
    Private Kindb As Integer
    Private KindBoundb As Integer
    Private Npointb As Integer
    Private Nelemb As Integer
    Private Nmatb As Integer


    '  **********************
    '  *  境界の初期データ  *
    '  **********************
    Private Sub BDatSet()
        ' Grows NrestP, JdirectP and VdirectP from NboundPb to NboundP rows and keeps rows 1 to
        ' NboundPb. It is called only from SpecSet, before NboundPb is overwritten, so NboundPb
        ' still holds the old count.
        Dim n, j, kindd As Integer
        Dim NrestPw(ElMa3DCom.NboundPb) As Integer '固定節点の数
        Dim JdirectPw(ElMa3DCom.NboundPb, 4) As Integer '拘束方向のフラグ配列
        Dim VdirectPw(ElMa3DCom.NboundPb, 4) As Single '固定節点の拘束量
        '配列の引渡し
        If ElMa3DCom.KindField < 3 Then '非ベクトルの時
            kindd = ElMa3DCom.Ndim '要素の種類
        Else
            kindd = 4
        End If
        For n = 1 To ElMa3DCom.NboundPb
            NrestPw(n) = ElMa3DCom.NrestP(n)
            For j = 1 To kindd
                JdirectPw(n, j) = ElMa3DCom.JdirectP(n, j) '拘束方向のコード
                VdirectPw(n, j) = ElMa3DCom.VdirectP(n, j) '固定節点の拘束量
            Next
        Next
        '配列の再宣言
        ReDim ElMa3DCom.NrestP(ElMa3DCom.NboundP)
        ReDim ElMa3DCom.JdirectP(ElMa3DCom.NboundP, 4)
        ReDim ElMa3DCom.VdirectP(ElMa3DCom.NboundP, 4)
        '配列の引戻し
        For n = 1 To ElMa3DCom.NboundPb
            ElMa3DCom.NrestP(n) = NrestPw(n)
            For j = 1 To kindd
                ElMa3DCom.JdirectP(n, j) = JdirectPw(n, j)
                ElMa3DCom.VdirectP(n, j) = VdirectPw(n, j)
            Next
        Next
    End Sub

    '  ****************
    '  *  境界面の設定*
    '  ****************
    Private Sub BSDatSet()
        ' Grows the boundary-surface arrays from NboundSb to NboundS rows with the same save,
        ' ReDim and restore steps as BDatSet. Each surface keeps two integer columns in NrestS and
        ' kindd columns of direction codes and values.
        Dim n, l, kindd As Integer
        Dim NrestSw(ElMa3DCom.NboundSb, 2) As Integer '面の構成節点
        Dim JdirectSw(ElMa3DCom.NboundSb, 4) As Integer '拘束方向のフラグ配列
        Dim VdirectSw(ElMa3DCom.NboundSb, 4) As Single '固定節点数の拘束量
        '配列の引渡し
        If ElMa3DCom.KindField < 3 Then '非ベクトルの時
            kindd = ElMa3DCom.Ndim '要素の種類
        Else
            kindd = 4
        End If
        For n = 1 To ElMa3DCom.NboundSb
            NrestSw(n, 1) = ElMa3DCom.NrestS(n, 1)
            NrestSw(n, 2) = ElMa3DCom.NrestS(n, 2)
            For l = 1 To kindd
                JdirectSw(n, l) = ElMa3DCom.JdirectS(n, l) '拘束方向のコード
                VdirectSw(n, l) = ElMa3DCom.VdirectS(n, l) '固定節点の拘束量
            Next
        Next
        '配列の再宣言
        ReDim ElMa3DCom.NrestS(ElMa3DCom.NboundS, 2)
        ReDim ElMa3DCom.JdirectS(ElMa3DCom.NboundS, 4)
        ReDim ElMa3DCom.VdirectS(ElMa3DCom.NboundS, 4)
        '配列の引戻し
        For n = 1 To ElMa3DCom.NboundSb
            ElMa3DCom.NrestS(n, 1) = NrestSw(n, 1)
            ElMa3DCom.NrestS(n, 2) = NrestSw(n, 2)
            For l = 1 To kindd
                ElMa3DCom.JdirectS(n, l) = JdirectSw(n, l)
                ElMa3DCom.VdirectS(n, l) = VdirectSw(n, l)
            Next
        Next
    End Sub

    '  **************************
    '  *    要素データの入力    *
    '  **************************
    Private Sub EDatSet()
        ' Grows NumMat and NNelem from Nelemb to Nelem rows and keeps the old rows. Each element
        ' carries 20 node columns, the only element kind that the program handles.
        Dim n, m, kindn As Integer
        kindn = 20 '要素の種類
        ' Nelemb still holds the element count from before this SpecSet pass, so exactly the rows
        ' that existed are saved.
        Dim NumMatSw(Nelemb) As Integer
        Dim NNelemSw(Nelemb, kindn) As Integer
        For n = 1 To Nelemb
            NumMatSw(n) = ElMa3DCom.NumMat(n)
            For m = 1 To kindn
                NNelemSw(n, m) = ElMa3DCom.NNelem(n, m)
            Next
        Next
        ReDim ElMa3DCom.NNelem(ElMa3DCom.Nelem, kindn)
        ReDim ElMa3DCom.NumMat(ElMa3DCom.Nelem)
        For n = 1 To Nelemb
            ElMa3DCom.NumMat(n) = NumMatSw(n)
            For m = 1 To kindn
                ElMa3DCom.NNelem(n, m) = NNelemSw(n, m)
            Next
        Next
    End Sub

    '  *********************
    '  *  電荷および電流   *
    '  *********************
    Private Sub FDatSet()
        ' Grows KelecP and QelecP from NelecPb to NelecP entries and keeps the first NelecPb.
        ' SpecSet forces NelecP to 0 when KindField is 1, 2 or 3, so this runs only when KindField
        ' is outside that set.
        Dim n As Integer
        Dim KelecPw(ElMa3DCom.NelecPb) As Integer
        Dim QelecPw(ElMa3DCom.NelecPb) As Single
        For n = 1 To ElMa3DCom.NelecPb
            KelecPw(n) = ElMa3DCom.KelecP(n)
            QelecPw(n) = ElMa3DCom.QelecP(n)
        Next
        ReDim ElMa3DCom.KelecP(ElMa3DCom.NelecP)
        ReDim ElMa3DCom.QelecP(ElMa3DCom.NelecP)
        For n = 1 To ElMa3DCom.NelecPb
            ElMa3DCom.KelecP(n) = KelecPw(n)
            ElMa3DCom.QelecP(n) = QelecPw(n)
        Next
    End Sub

    '  **************************
    '  *  境界面の法線ベクトル  *
    '  **************************
    Private Sub HDatSet()
        ' Grows KsurfFlux (two columns per entry) and Pnorm from Nfluxb to Nflux entries and keeps
        ' the old ones. SpecSet forces Nflux to 0 when KindField is 2 or 3, so only the other
        ' kinds can reach it.
        Dim n, i As Integer
        Dim KsurfFluxSw(ElMa3DCom.Nfluxb, 2) As Integer
        Dim Fluxw(ElMa3DCom.Nfluxb) As Single
        For n = 1 To ElMa3DCom.Nfluxb
            For i = 1 To 2
                KsurfFluxSw(n, i) = ElMa3DCom.KsurfFlux(n, i)
            Next
            Fluxw(n) = ElMa3DCom.Pnorm(n)
        Next
        ReDim ElMa3DCom.KsurfFlux(ElMa3DCom.Nflux, 2)
        ReDim ElMa3DCom.Pnorm(ElMa3DCom.Nflux)
        For n = 1 To ElMa3DCom.Nfluxb
            For i = 1 To 2
                ElMa3DCom.KsurfFlux(n, i) = KsurfFluxSw(n, i)
            Next
            ElMa3DCom.Pnorm(n) = Fluxw(n)
        Next
    End Sub

    '  *********************
    '  *  節点座標の入力   *
    '  *********************
    Private Sub PDatSet()
        ' Grows the X, Y and Z coordinate arrays from Npointb to Npoint nodes, and keeps the
        ' coordinates already entered for nodes 1 to Npointb.
        Dim n As Integer
        Dim XSw(Npointb), YSw(Npointb), ZSw(Npointb) As Single
        For n = 1 To Npointb
            XSw(n) = ElMa3DCom.Xdata(n)
            YSw(n) = ElMa3DCom.Ydata(n)
            ZSw(n) = ElMa3DCom.Zdata(n)
        Next
        ReDim ElMa3DCom.Xdata(ElMa3DCom.Npoint)
        ReDim ElMa3DCom.Ydata(ElMa3DCom.Npoint)
        ReDim ElMa3DCom.Zdata(ElMa3DCom.Npoint)
        For n = 1 To Npointb
            ElMa3DCom.Xdata(n) = XSw(n)
            ElMa3DCom.Ydata(n) = YSw(n)
            ElMa3DCom.Zdata(n) = ZSw(n)
        Next
    End Sub

    '  **************************
    '  *  各種の情報設定プロシージャ群 *
    '  **************************
    Private Sub SpecSet()
        ' The order matters: read and compare every input, then resize the arrays that grew, then
        ' copy the new counts into the baselines. The resize routines use the baselines as the old
        ' row counts. KdataChange is only ever set to 1 here, never cleared.
        Dim Titlew As String
        '  *********************
        '  *  タイトルの入力   *
        '  *********************
        Titlew = ElMa3DCom.Title
        ElMa3DCom.Title = Me.TextBox1.Text
        If Titlew <> ElMa3DCom.Title Then
            ElMa3DCom.KdataChange = 1
        End If
        '  **************************
        '  *  節点数,要素数の入力   *
        '  **************************
        ElMa3DCom.Npoint = CInt(Val(Me.TextBox2.Text))
        If ElMa3DCom.Npoint < 20 Then
            ElMa3DCom.Npoint = 20
        End If
        ElMa3DCom.Nelem = CInt(Val(Me.TextBox3.Text))
        If ElMa3DCom.Nelem < 1 Then
            ElMa3DCom.Nelem = 1
        End If
        If Npointb <> ElMa3DCom.Npoint Or Nelemb <> ElMa3DCom.Nelem Then
            ElMa3DCom.KdataChange = 1
        End If
        '  *****************************
        '  *  材料データ数の入力       *
        '  *****************************
        ElMa3DCom.Nmat = CInt(Val(Me.TextBox4.Text))
        If ElMa3DCom.Nmat < 1 Then
            ElMa3DCom.Nmat = 1
        End If
        If Nmatb <> ElMa3DCom.Nmat Then
            ElMa3DCom.KdataChange = 1
        End If
        '  *********************************
        '  *  電位固定･非固定の節点数       *
        '  *  電位固定･非固定の面数         *
        '  *********************************
        ElMa3DCom.NboundP = CInt(Val(Me.TextBox5.Text))
        ElMa3DCom.NboundS = CInt(Val(Me.TextBox6.Text))
        If ElMa3DCom.NboundPb <> ElMa3DCom.NboundP Or
          ElMa3DCom.NboundSb <> ElMa3DCom.NboundS Then
            ElMa3DCom.KdataChange = 1
        End If
        '  ***************************
        '  *   電荷負荷の節点数      *
        '  *   境界面数              *
        '  ***************************
        ElMa3DCom.Nflux = CInt(Val(Me.TextBox7.Text))
        ElMa3DCom.NelecP = CInt(Val(Me.TextBox8.Text))
        ' These zeros match the load and radio handlers. Kind 1 hides TextBox8, and kinds 2 and 3
        ' hide both TextBox7 and TextBox8, so a hidden box cannot supply a count.
        If ElMa3DCom.KindField = 1 Then
            ElMa3DCom.NelecP = 0 '（数値入力しないようにしている）
        ElseIf ElMa3DCom.KindField = 2 Then
            ElMa3DCom.Nflux = 0 '（数値入力しないようにしている）
            ElMa3DCom.NelecP = 0 '（数値入力しないようにしている）
        ElseIf ElMa3DCom.KindField = 3 Then
            ElMa3DCom.Nflux = 0 '（数値入力しないようにしている）
            ElMa3DCom.NelecP = 0 '（数値入力しないようにしている）
        End If
        If ElMa3DCom.Nfluxb <> ElMa3DCom.Nflux Or
          ElMa3DCom.NelecPb <> ElMa3DCom.NelecP Then
            ElMa3DCom.KdataChange = 1
        End If
        Dim Cyclew As Single
        '  ***************************
        '  *   ベクトルの正弦波周波数  *
        '  ***************************
        Cyclew = ElMa3DCom.Cycle
        ' TextBox9 is read for every field kind, although it is shown only for KindField 3.
        ElMa3DCom.Cycle = CSng(Val(Me.TextBox9.Text))
        If Cyclew <> ElMa3DCom.Cycle Then
            ElMa3DCom.KdataChange = 1
        End If
        '  ***************************
        '  *   Gauss数値積分のデータ  *
        '  ***************************
        ElMa3DCom.Ngaus = 3
        ' The radio handlers have already written KindField and KindBound directly, so this
        ' compares them with the values saved at load or at the last SpecSet.
        If Kindb <> ElMa3DCom.KindField Or KindBoundb <> ElMa3DCom.KindBound Then
            ElMa3DCom.KdataChange = 1
        End If
        '  ***************************
        '  *  各種データがふえた時の *
        '  *  配列の数の変更         *
        '  ***************************
        '-節点座標データの変更
        If ElMa3DCom.Npoint > Npointb Then
            PDatSet()
        End If
        '要素数がふえたとき
        If ElMa3DCom.Nelem > Nelemb Then
            EDatSet()
        End If
        '材料データの数がふえたとき
        If ElMa3DCom.Nmat > Nmatb Then
            ' MDatSet2 receives the old and the new material count, in that order.
            ElMa3DCom.MDatSet2(Nmatb, ElMa3DCom.Nmat)
        End If
        '境界条件の数がふえたとき
        If ElMa3DCom.NboundP > ElMa3DCom.NboundPb Then
            BDatSet()
        End If
        '境界面の数がふえた時
        If ElMa3DCom.NboundS > ElMa3DCom.NboundSb Then
            BSDatSet()
        End If
        '電束の流れがふえたとき
        If ElMa3DCom.Nflux > ElMa3DCom.Nfluxb Then
            HDatSet()
        End If
        '電荷の数がふえたとき
        If ElMa3DCom.NelecP > ElMa3DCom.NelecPb Then
            FDatSet()
        End If
        '※現在値をオリジナルの値に戻す
        Kindb = ElMa3DCom.KindField
        KindBoundb = ElMa3DCom.KindBound
        Npointb = ElMa3DCom.Npoint
        Nelemb = ElMa3DCom.Nelem
        Nmatb = ElMa3DCom.Nmat
        ElMa3DCom.NboundPb = ElMa3DCom.NboundP
        ElMa3DCom.NboundSb = ElMa3DCom.NboundS
        ElMa3DCom.Nfluxb = ElMa3DCom.Nflux
        ElMa3DCom.NelecPb = ElMa3DCom.NelecP
    End Sub

    '設定ボタンのクリック
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The inputs are applied, and the arrays grown, before the next form opens, so ElMa3DDat2
        ' sees the new sizes.
        SpecSet()
        Dim EM3DDat2 As New ElMa3DDat2()
        EM3DDat2.Show()
        Me.Close()
    End Sub
    '中止ボタンのクリック
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Closes without calling SpecSet. Text-box edits are dropped, but a field-kind or
        ' boundary-mode change made with the radio buttons is already stored in ElMa3DCom, along
        ' with its material-array resets.
        Me.Close()
    End Sub
    'すべて確定ボタンのクリック
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Applies the inputs and then asks whether to save. Only Yes sets InOut to 1, opens
        ' AnalDat6 and closes this form; No leaves the form open with the values already applied.
        Dim Pmsg As MsgBoxStyle
        Dim Ptitle As String
        SpecSet()
        Pmsg = MsgBoxStyle.YesNo
        Ptitle = "ファイル保存"
        Dim ans As MsgBoxResult = MsgBox("ファイルへ保存しますか？", Pmsg, Ptitle)
        If ans = MsgBoxResult.Yes Then
            ElMa3DCom.InOut = 1
            Dim Pdat6 As New AnalDat6()
            Pdat6.Show()
            Me.Close()
        End If
    End Sub

    '＊＊＊＊＊＊＊  初期表示  ＊＊＊＊＊＊＊＊＊
    Private Sub ElMa3DDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '初期値の表示
        Me.TextBox1.Text = ElMa3DCom.Title
        ' Str puts a leading space before a non-negative number, for example Str(20) gives " 20",
        ' and LTrim removes it.
        Me.TextBox2.Text = LTrim(Str(ElMa3DCom.Npoint))
        Me.TextBox3.Text = LTrim(Str(ElMa3DCom.Nelem))
        Me.TextBox4.Text = LTrim(Str(ElMa3DCom.Nmat))
        Me.TextBox5.Text = LTrim(Str(ElMa3DCom.NboundP))
        Me.TextBox6.Text = LTrim(Str(ElMa3DCom.NboundS))
        Me.TextBox7.Text = LTrim(Str(ElMa3DCom.Nflux))
        Me.TextBox8.Text = LTrim(Str(ElMa3DCom.NelecP))
        Me.TextBox9.Text = LTrim(Str(ElMa3DCom.Cycle))
        '※項目の表示
        Select Case ElMa3DCom.KindField
            Case 0 '静電界の時
                Me.RadioButton1.Checked = True
                Me.Label6.Text = "電位固定･非固定の節点数"
                Me.Label3.Text = "電位固定･非固定の面の数"
                Me.Label9.Text = "電束固定境界の面の数（数値0は不要）"
                Me.Label11.Text = "電荷負荷の節点数"
                Me.Label9.Visible = True
                Me.TextBox7.Visible = True
                Me.Label11.Visible = True
                Me.TextBox8.Visible = True
                Me.Label16.Visible = False
                Me.TextBox9.Visible = False
            Case 1 '磁界の時
                Me.RadioButton2.Checked = True
                Me.Label6.Text = "磁位固定･非固定の節点数"
                Me.Label3.Text = "磁位固定･非固定の面の数"
                Me.Label9.Text = "磁束固定境界の面の数（数値0は不要）"
                Me.Label9.Visible = True
                Me.TextBox7.Visible = True
                Me.Label11.Visible = False
                Me.TextBox8.Visible = False
                Me.Label16.Visible = False
                Me.TextBox9.Visible = False
            Case 2 '静磁界でベクトルポテンシャルの時
                Me.RadioButton3.Checked = True
                Me.Label6.Text = "Ａ固定･非固定の節点数"
                Me.Label3.Text = "Ａ固定･非固定の面の数"
                Me.Label9.Visible = False
                Me.TextBox7.Visible = False
                Me.Label11.Visible = False
                Me.TextBox8.Visible = False
                Me.Label16.Visible = False
                Me.TextBox9.Visible = False
            Case 3 '渦電流
                Me.RadioButton4.Checked = True
                Me.Label6.Text = "変数固定･非固定の節点数"
                Me.Label3.Text = "変数固定･非固定の面の数"
                Me.Label9.Visible = False
                Me.TextBox7.Visible = False
                Me.Label11.Visible = False
                Me.TextBox8.Visible = False
                Me.Label16.Visible = True
                Me.TextBox9.Visible = True
        End Select
        If ElMa3DCom.KindBound = 0 Then
            Me.RadioButton5.Checked = True '境界の設定区分自動
        Else
            Me.RadioButton6.Checked = True '境界の設定区分非自動
        End If
        '現在値をオリジナルの値に戻す
        Kindb = ElMa3DCom.KindField
        KindBoundb = ElMa3DCom.KindBound
        Npointb = ElMa3DCom.Npoint
        Nelemb = ElMa3DCom.Nelem
        Nmatb = ElMa3DCom.Nmat
        ElMa3DCom.NboundPb = ElMa3DCom.NboundP
        ElMa3DCom.NboundSb = ElMa3DCom.NboundS
        ElMa3DCom.Nfluxb = ElMa3DCom.Nflux
        ElMa3DCom.NelecPb = ElMa3DCom.NelecP
    End Sub
    '*******************************************
    '  解析の種類のエリアをクリックした場合の処理 
    '*******************************************
    Private Sub RadioButton1_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        ' The guard means clicking the kind already selected does nothing, so the material arrays
        ' are not wiped.
        If ElMa3DCom.KindField <> 0 Then
            ElMa3DCom.KindField = 0 '解析の種類
            ElMa3DCom.Ndim = 1 '要素の種類
            ElMa3DCom.Mprop = 2
            ' ReDim without Preserve clears DataMat and resizes it to Mprop columns: 2, 1, 4 and 5
            ' for kinds 0 to 3. Switching kind therefore drops any material properties already
            ' entered.
            ReDim ElMa3DCom.DataMat(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
            Me.Label6.Text = "電位固定･非固定の節点数"
            Me.Label3.Text = "電位固定･非固定の面の数"
            Me.Label9.Text = "電束固定境界の面の数（数値0は不要）"
            Me.Label11.Text = "電荷負荷の節点数"
            Me.Label9.Visible = True
            Me.TextBox7.Visible = True
            Me.Label11.Visible = True
            Me.TextBox8.Visible = True
            Me.Label16.Visible = False
            Me.TextBox9.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Besides DataMat, this kind also resets NMdiv, BMat and Rmyu to one entry per material.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        If ElMa3DCom.KindField <> 1 Then
            ElMa3DCom.KindField = 1 '解析の種類
            ElMa3DCom.Ndim = 1 '要素の種類
            ElMa3DCom.Mprop = 1
            ReDim ElMa3DCom.NMdiv(ElMa3DCom.Nmat)
            ReDim ElMa3DCom.DataMat(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
            ReDim ElMa3DCom.BMat(ElMa3DCom.Nmat, 1) '節点の方向
            ReDim ElMa3DCom.Rmyu(ElMa3DCom.Nmat, 1) '節点の方向
            Me.Label6.Text = "磁位固定･非固定の節点数"
            Me.Label3.Text = "磁位固定･非固定の面の数"
            Me.Label9.Text = "磁束固定境界の面の数（数値0は不要）"
            Me.Label9.Visible = True
            Me.TextBox7.Visible = True
            Me.Label11.Visible = False
            Me.TextBox8.Visible = False
            Me.Label16.Visible = False
            Me.TextBox9.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Like kind 1 this resets NMdiv, BMat and Rmyu, and it also resets KindJdef; Ndim becomes 3,
    ''' so BDatSet and BSDatSet copy three constraint columns.
    ''' </summary>
    Private Sub RadioButton3_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.Click
        If ElMa3DCom.KindField <> 2 Then
            ElMa3DCom.KindField = 2 '解析の種類
            ElMa3DCom.Ndim = 3 '要素の種類
            ElMa3DCom.Mprop = 4
            ReDim ElMa3DCom.NMdiv(ElMa3DCom.Nmat)
            ReDim ElMa3DCom.KindJdef(ElMa3DCom.Nmat)
            ReDim ElMa3DCom.DataMat(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
            ReDim ElMa3DCom.BMat(ElMa3DCom.Nmat, 1) '節点の方向
            ReDim ElMa3DCom.Rmyu(ElMa3DCom.Nmat, 1) '節点の方向
            Me.Label6.Text = "Ａ固定･非固定の節点数"
            Me.Label3.Text = "Ａ固定･非固定の面の数"
            Me.Label9.Visible = False
            Me.TextBox7.Visible = False
            Me.Label11.Visible = False
            Me.TextBox8.Visible = False
            Me.Label16.Visible = False
            Me.TextBox9.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Ndim becomes 8, which BDatSet and BSDatSet do not use as a column count; for this kind they
    ''' copy 4 columns. TextBox9 is shown here so the frequency can be entered.
    ''' </summary>
    Private Sub RadioButton4_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.Click
        If ElMa3DCom.KindField <> 3 Then
            ElMa3DCom.KindField = 3 '解析の種類
            ElMa3DCom.Ndim = 8 '要素の種類
            ElMa3DCom.Mprop = 5
            ReDim ElMa3DCom.KindJdef(ElMa3DCom.Nmat)
            ReDim ElMa3DCom.DataMat(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
            Me.Label6.Text = "変数固定･非固定の節点数"
            Me.Label3.Text = "変数固定･非固定の面の数"
            Me.Label9.Visible = False
            Me.TextBox7.Visible = False
            Me.Label11.Visible = False
            Me.TextBox8.Visible = False
            Me.Label16.Visible = True
            Me.TextBox9.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' The boundary mode is stored at once, and SpecSet flags a change by comparing it with
    ''' KindBoundb. Load shows 0 with RadioButton5.
    ''' </summary>
    Private Sub RadioButton5_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton5.Click
        ElMa3DCom.KindBound = 0
    End Sub
    ''' <summary>
    ''' Any nonzero KindBound is shown at load with RadioButton6; this button stores 1.
    ''' </summary>
    Private Sub RadioButton6_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.Click
        ElMa3DCom.KindBound = 1
    End Sub

End Class
