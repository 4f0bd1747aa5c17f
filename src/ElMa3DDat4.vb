''' <summary>
''' A form for entering per-material data one material at a time. One mode shows a segment table of
''' flux density and permeability; the other shows a single row of current-density or magnetization
''' values. Each display method builds a fresh DataTable into Dtx and binds it, and each store
''' method parses Dtx back into the shared arrays with Val. The Next button stores, then advances
''' KSmat or switches mode. Paste snapshots the grid into DataBuf, and Cancel restores that snapshot
''' only while the same material and mode are still displayed.
''' </summary>
Public Class ElMa3DDat4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Snapshot taken by PasteTreat, indexed (column, row), covering columns 0..j_max and rows
    ''' 0..Mx.
    ''' </summary>
    Dim DataBuf(,) As String

    ''' <summary>
    ''' Row and column of the cell that was current at paste time; also used as the scroll position
    ''' when a table is rebound.
    ''' </summary>
    Dim Inum As Integer
    Dim Jnum As Integer

    ''' <summary>
    ''' 0 selects the segment table (MDatDisp/MDatStore), 1 selects the single-row table
    ''' (MDatDisp2/MDatStore2).
    ''' </summary>
    Dim KindData As Integer
    Dim KSmat As Integer
    ''' <summary>
    ''' Material and mode captured at paste time. KSmatP starts at 0 while KSmat starts at 1, so a
    ''' cancel before any paste fails the check in CancelTreat instead of reading an empty DataBuf.
    ''' </summary>
    Dim KSmatP As Integer
    Dim KindDataP As Integer

    Dim Dtx As New DataTable

    Private Sub CancelTreat()

        ' The snapshot belongs to the material and the table shown at paste time. Restoring it onto
        ' another material or table would overwrite the wrong data.
        If KSmat <> KSmatP Or KindData <> KindDataP Then
            MsgBox("貼り付けた材料番号が異なります！", , "操作エラー")
            Return
        End If

        Dim i As Integer
        Dim Nmu As Integer
        Dim j As Integer
        Dim JN As Integer

        ' Bounds mirror those PasteTreat used to fill DataBuf, so every index read here was
        ' written there.
        If KindData = 0 Then
            Nmu = NMdiv(KSmat)
            JN = 2
        Else
            If KindJdef(KSmat) = 0 Or KindJdef(KSmat) = 2 Then
                JN = 2
            Else
                JN = 1
            End If
        End If

        ' In the segment table, column 0 is not restored because paste never writes it.
        If KindData = 0 Then
            For i = 0 To Nmu
                For j = 1 To JN
                    DataGrid1.Item(j, i).Value = DataBuf(j, i)
                Next
            Next
        Else
            For j = 0 To JN
                DataGrid1.Item(j, 0).Value = DataBuf(j, 0)
            Next
        End If

        ' Puts the cursor back on the cell where the paste started.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    Private Sub MDatDisp(ByVal k As Integer)
        '材料別の透磁率データの入力（透磁力の一定モデル)

        Dim i As Integer
        Dim Dt As New DataTable

        Label1.Text = "材料別の透磁率データの入力"
        Label2.Text = "材料番号" & Str(k)
        Label4.Text = ""

        ' One row per segment end, numbered 0..NMdiv(k), so the table has NMdiv(k)+1 rows.
        Dt.MinimumCapacity = NMdiv(k) + 1
        Dt.Columns.Add("区分端番号", GetType(System.String))
        Dt.Columns.Add("磁束密度", GetType(System.String))
        Dt.Columns.Add("透磁率", GetType(System.String))

        For i = 0 To NMdiv(k)
            Dim Dr As DataRow = Dt.NewRow        'DataRowを取得する
            '行にデータを追加する
            Dr(0) = Str(i)
            Dr(1) = Str(BMat(k, i))
            Dr(2) = Str(Rmyu(k, i))
            '行をテーブルに追加する
            Dt.Rows.Add(Dr)
        Next

        ' MDatStore reads from Dtx, so the newly bound table must replace it here.
        Dtx = Dt

        DataGrid1.DataSource = Dtx
        ' Keeps the view at the last paste position; Button1 resets both to 0 before showing the
        ' next material.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    Private Sub MDatDisp2(ByVal k As Integer)
        '材料別の一様な電流密度、磁化する場合のデータの入力
        '透磁力の一定モデル)

        Dim i As Integer
        Dim Np As Integer
        Dim Nloop As Integer
        Dim Dt As New DataTable

        Label2.Text = "材料番号" & Str(k)
        Dt.MinimumCapacity = 1

        Select Case KindJdef(k)
            Case 0
                Label1.Text = "材料別の電流密度データの入力"
                Dt.Columns.Add("Ｊx", GetType(System.String))
                Dt.Columns.Add("Ｊy", GetType(System.String))
                Dt.Columns.Add("Ｊz", GetType(System.String))
                Label4.Text = ""
            Case 1
                Label1.Text = "材料別の電流密度データの入力"
                Dt.Columns.Add("要素面番号", GetType(System.String))
                Dt.Columns.Add("電流密度Ｊ", GetType(System.String))
                Label4.Text = "［要素面番号］電流が入力する面の番号（各要素同一）"
            Case 2
                Label1.Text = "材料別の磁化データの入力"
                Dt.Columns.Add("Ｍx", GetType(System.String))
                Dt.Columns.Add("Ｍy", GetType(System.String))
                Dt.Columns.Add("Ｍz", GetType(System.String))
                Label4.Text = ""
            Case 3
                Label1.Text = "材料別の磁化データの入力"
                Dt.Columns.Add("要素面番号", GetType(System.String))
                Dt.Columns.Add("磁化Ｍ", GetType(System.String))
                Label4.Text = "［要素面番号］磁化向きを定義する開始面の番号（各要素同一）"
        End Select

        ' Np is the first DataMat index shown. With KindField=2 and KindJdef=0, DataMat(k,1..3)
        ' fills columns 0..2; otherwise, with KindJdef=1, DataMat(k,3..4) fills columns 0..1.
        If KindField = 2 Then
            Np = 1
        Else
            Np = 3
        End If

        '行にデータを追加する
        Dim Dr As DataRow = Dt.NewRow

        If KindJdef(k) = 0 Or KindJdef(k) = 2 Then
            Nloop = Np + 2
        Else
            Nloop = Np + 1
        End If

        Dim l As Integer = 0
        For i = Np To Nloop
            Dr(l) = Str(DataMat(k, i))
            l += 1
        Next
        '行をテーブルに追加する
        Dt.Rows.Add(Dr)

        Dtx = Dt

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Column 0 holds only the segment number and is not read back. A cell Val cannot parse from
    ''' its start stores 0.
    ''' </summary>
    Private Sub MDatStore(ByVal k As Integer)
        Dim i As Integer

        For i = 0 To NMdiv(k)
            BMat(k, i) = Val(Dtx.Rows(i)(1))
            Rmyu(k, i) = Val(Dtx.Rows(i)(2))
        Next

    End Sub

    ''' <summary>
    ''' Uses the same Np/Nloop mapping as MDatDisp2, so column l goes back to DataMat(k, Np+l).
    ''' </summary>
    Private Sub MDatStore2(ByVal k As Integer)
        Dim i As Integer
        Dim Np As Integer
        Dim Nloop As Integer

        If KindField = 2 Then
            Np = 1
        Else
            Np = 3
        End If

        If KindJdef(k) = 0 Or KindJdef(k) = 2 Then
            Nloop = Np + 2
        Else
            Nloop = Np + 1
        End If

        Dim l As Integer = 0
        For i = Np To Nloop
            DataMat(k, i) = Val(Dtx.Rows(0)(l))
            l += 1
        Next

    End Sub

    Private Sub PasteTreat()

        ' クリップボードからdatagridviewに貼り付け処理
        ' 改行(\r\n)とタブ(\t)を含むクリップボードの場合
        Dim LineSp As Char() = {vbCr}       '行区切り
        ' Cells within a line may be separated by tabs or commas.
        Dim ComSp As Char() = {vbTab, ","}  '列区切り
        Dim InLine() As String

        'クリップボードから空かどうかのチェック
        If Not System.Windows.Forms.Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Return
        End If

        '行方向で管理されられるで一度配列に格納する
        InLine = Clipboard.GetText.Replace(vbLf, "").Split(LineSp)

        Dim i_max As Integer '行
        Dim j_max As Integer '列

        i_max = InLine.Length
        ' Text ending with a line break leaves an empty last element, which is not counted as a
        ' row.
        If InLine(i_max - 1) = "" Then i_max -= 1
        Dim i As Integer
        Dim J As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim m2 As Integer
        Dim Mx As Integer
        Dim m1 As Integer
        Dim InCom() As String

        Y = DataGrid1.CurrentCell.ColumnIndex
        X = DataGrid1.CurrentCell.RowIndex

        Inum = X
        Jnum = Y

        ' Records which material and mode this snapshot belongs to, for the check in CancelTreat.
        KSmatP = KSmat : KindDataP = KindData

        ' Commits the grid's current values to the arrays before the snapshot and paste overwrite
        ' them.
        If KindData = 0 Then
            MDatStore(KSmat)
            Mx = NMdiv(KSmat)
            j_max = 2
        Else
            MDatStore2(KSmat)
            Mx = 0
            If KindJdef(KSmat) = 0 Or KindJdef(KSmat) = 2 Then
                j_max = 2
            Else
                j_max = 1
            End If
        End If
        ReDim DataBuf(j_max, Mx)

        ' Snapshot of the whole table, so Cancel can undo a paste of any size.
        For i = 0 To Mx
            For J = 0 To j_max
                DataBuf(J, i) = DataGrid1.Item(J, i).Value
            Next
        Next

        'データの貼り付け処理
        If KindData = 0 Then
            ' Example: current cell row 2, column 1, with text "1\t2\r\n3\t4\r\n" gives i_max=2
            ' and fills rows 2 and 3, columns 1 and 2. Rows past Mx stop the loop.
            For i = 0 To i_max - 1
                m1 = X + i
                If m1 > Mx Then Exit For

                InCom = InLine(i).Split(ComSp)
                For J = 0 To InCom.Length - 1
                    m2 = Y + J
                    ' Column 0 is the segment number and is never overwritten; cells past the last
                    ' column are dropped.
                    If m2 <= j_max And m2 > 0 Then
                        DataGrid1.Item(m2, m1).Value = InCom(J)
                    End If
                Next J
            Next i
        Else
            For i = 0 To i_max - 1
                m1 = X + i
                If m1 > Mx Then Exit For

                InCom = InLine(i).Split(ComSp)
                For J = 0 To InCom.Length - 1
                    m2 = Y + J
                    ' In the single-row table every column holds data, so only the right edge is
                    ' clipped.
                    If m2 <= j_max Then
                        DataGrid1.Item(m2, m1).Value = InCom(J)
                    End If
                Next J
            Next i
        End If

        ' Pasted values stay only in the grid until the next store, which happens on Next or the
        ' next paste.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    ''' <summary>
    ''' Stores the shown values, then moves on. After the last material in segment mode, the form
    ''' restarts at material 1 in single-row mode unless KindField is 1.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If KindData = 0 Then
            MDatStore(KSmat)
        Else
            MDatStore2(KSmat)
        End If

        If KSmat = Nmat Then
            If KindField = 1 Or KindData = 1 Then
                Dim wEl1 As New ElMa3DDat1
                wEl1.Show()
                Close()
            Else
                Inum = 0
                Jnum = 0
                KindData = 1
                KSmat = 1
                MDatDisp2(1)
            End If
        Else
            Inum = 0
            Jnum = 0
            KSmat = KSmat + 1
            If KindData = 0 Then
                MDatDisp(KSmat)
            Else
                MDatDisp2(KSmat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns to the ElMa3DDat1 form without storing the grid.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '戻るボタン
        Dim wEl1 As New ElMa3DDat1
        wEl1.Show()
        Close()
    End Sub

    Private Sub ElMa3DDat4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        KindData = 0

        KSmat = 1

        ' KindField values of 3 or more skip the segment table and start directly in single-row
        ' mode.
        If KindField < 3 Then
            MDatDisp(1)
        Else
            KindData = 1
            MDatDisp2(1)
        End If

    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            If e.KeyCode = Keys.V Then
                PasteTreat()
            End If
        End If

        ' Set on every key press, not only on paste.
        KdataChange = 1

    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1

    End Sub

    ''' <summary>
    ''' Copies the selected cells in the grid's clipboard format, which PasteTreat can read back as
    ''' tab-separated lines.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        System.Windows.Forms.Clipboard.SetDataObject(DataGrid1.GetClipboardContent())
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        PasteTreat()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        CancelTreat()

    End Sub
    ' The grid binds with AutoSizeColumnsMode None (AllCells throws from Mono's DataGridView while
    ' binding) and sizes its columns to all cells once each binding is complete.
    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
