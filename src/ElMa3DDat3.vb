''' <summary>
''' A dialog for renumbering the faces of a range of elements by reordering each element's 20 node
''' entries in the shared NNelem table. Load shows the element range 1 to Nelem and the values held
''' in the four fields. The set button reads and checks the range and the old and new face numbers.
''' It then maps the (old, new) face pair to one of eight fixed permutations and rewrites every
''' element in the range with it. Finally it raises KdataChange and offers to open AnalDat6 for
''' output. The form closes whether or not the output form is opened.
''' </summary>
Public Class ElMa3DDat3

    ''' <summary>
    ''' First and last element of the range to renumber, inclusive; Button1_Click fills them from
    ''' the text boxes before checking them.
    ''' </summary>
    Dim Kelem1 As Integer
    Dim Kelem2 As Integer
    ''' <summary>
    ''' Face numbers before and after the change; both must lie in 1 to 6 and differ.
    ''' </summary>
    Dim NSold As Integer
    Dim NSnew As Integer

    ''' <summary>
    ''' Fills the inputs from the fields, so a fresh form shows 0 in every box because Integer
    ''' fields start at 0.
    ''' </summary>
    Private Sub ElMa3DDat3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '表示
        Label2.Text = "要素番号の範囲（1～" & Str(Nelem) & "）"
        ' Str puts a leading space before non-negative numbers, so 5 shows as " 5"; Val later
        ' skips that space.
        TextBox1.Text = Str(Kelem1)
        TextBox2.Text = Str(Kelem2)
        TextBox3.Text = Str(NSold)
        TextBox4.Text = Str(NSnew)

    End Sub

    ''' <summary>
    ''' Validates the input, applies one permutation to each element in the range, flags the data as
    ''' changed, and then closes the form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '設定ボタン
        Dim Kelem As Integer
        Dim No2 As Integer
        Dim I2, Err As Integer
        ' Indexes 1 to 20 are used and index 0 is not; this holds a snapshot of one element's node
        ' entries.
        Dim NoFSV(20) As Integer

        'データの読み込み
        Kelem1 = Val(TextBox1.Text)
        ' Val returns 0 for text that is not a number, and the range check below then rejects it;
        ' fractional input is rounded into Integer.
        Kelem2 = Val(TextBox2.Text)
        NSold = Val(TextBox3.Text)
        NSnew = Val(TextBox4.Text)

        'データの適正判定
        Err = 0
        ' Err is 1 only when every condition holds: 1 <= Kelem1 <= Kelem2 <= Nelem, both faces are
        ' in 1 to 6, and the faces differ; any failure leaves Err at 0.
        If Kelem1 > 0 And Kelem1 <= Kelem2 AndAlso Kelem2 <= Nelem And NSold > 0 And NSnew > 0 AndAlso NSold <> NSnew And NSold < 7 And NSnew < 7 Then
            Err = 1
        End If
        ' On bad input nothing in NNelem has been touched yet, so the user can correct the boxes
        ' and press the button again.
        If Err = 0 Then
            MsgBox("要素面番号の変更データが正しくありません！", MsgBoxStyle.OkOnly, "データ入力エラー")
            Exit Sub
        End If

        'データの入れ替え
        For Kelem = Kelem1 To Kelem2
            ' The copy is needed because the rewrite below reads old entries after it has
            ' overwritten some of them; for example, case 2 sets entry 1 from entry 19 and later
            ' entry 19 from entry 1.
            For I2 = 1 To 20
                NoFSV(I2) = NNelem(Kelem, I2)
            Next
            ' Maps the (old, new) pair to a permutation number from 2 to 9, e.g. old 3, new 5
            ' gives 7. Each reversed pair picks the inverse permutation: (3,5) gives 7 and (5,3)
            ' gives 8, (1,3) gives 4 and (3,1) gives 3. Running the same range again with the
            ' faces swapped therefore restores the original order. Because the inputs are checked,
            ' every pass sets No2.
            Select Case NSold
                Case 1
                    Select Case NSnew
                        Case 2
                            No2 = 2
                        Case 3
                            No2 = 4
                        Case 4
                            No2 = 3
                        Case 5
                            No2 = 6
                        Case 6
                            No2 = 5
                    End Select
                Case 2
                    Select Case NSnew
                        Case 1
                            No2 = 2
                        Case 3
                            No2 = 3
                        Case 4
                            No2 = 4
                        Case 5
                            No2 = 5
                        Case 6
                            No2 = 6
                    End Select
                Case 3
                    Select Case NSnew
                        Case 1
                            No2 = 3
                        Case 2
                            No2 = 4
                        Case 4
                            No2 = 2
                        Case 5
                            No2 = 7
                        Case 6
                            No2 = 8
                    End Select
                Case 4
                    Select Case NSnew
                        Case 1
                            No2 = 4
                        Case 2
                            No2 = 3
                        Case 3
                            No2 = 2
                        Case 5
                            No2 = 8
                        Case 6
                            No2 = 7
                    End Select
                Case 5
                    Select Case NSnew
                        Case 1
                            No2 = 5
                        Case 2
                            No2 = 6
                        Case 3
                            No2 = 8
                        Case 4
                            No2 = 7
                        Case 6
                            No2 = 9
                    End Select
                Case 6
                    Select Case NSnew
                        Case 1
                            No2 = 6
                        Case 2
                            No2 = 5
                        Case 3
                            No2 = 7
                        Case 4
                            No2 = 8
                        Case 5
                            No2 = 9
                    End Select
            End Select

            ' Each case writes new entry k from old entry NoFSV(j). Case 2 swaps the pairs (1,19),
            ' (2,18), (3,17), (4,16), (5,15), (6,14), (7,13), (8,20), (9,12) and (10,11), so it is
            ' its own inverse; cases 3 and 4 undo each other, as do cases 5 and 6.
            Select Case No2
                Case 2
                    NNelem(Kelem, 1) = NoFSV(19)
                    NNelem(Kelem, 2) = NoFSV(18)
                    NNelem(Kelem, 3) = NoFSV(17)
                    NNelem(Kelem, 4) = NoFSV(16)
                    NNelem(Kelem, 5) = NoFSV(15)
                    NNelem(Kelem, 6) = NoFSV(14)
                    NNelem(Kelem, 7) = NoFSV(13)
                    NNelem(Kelem, 8) = NoFSV(20)
                    NNelem(Kelem, 9) = NoFSV(12)
                    NNelem(Kelem, 10) = NoFSV(11)
                    NNelem(Kelem, 11) = NoFSV(10)
                    NNelem(Kelem, 12) = NoFSV(9)
                    NNelem(Kelem, 13) = NoFSV(7)
                    NNelem(Kelem, 14) = NoFSV(6)
                    NNelem(Kelem, 15) = NoFSV(5)
                    NNelem(Kelem, 16) = NoFSV(4)
                    NNelem(Kelem, 17) = NoFSV(3)
                    NNelem(Kelem, 18) = NoFSV(2)
                    NNelem(Kelem, 19) = NoFSV(1)
                    NNelem(Kelem, 20) = NoFSV(8)

                Case 3
                    NNelem(Kelem, 1) = NoFSV(13)
                    NNelem(Kelem, 2) = NoFSV(14)
                    NNelem(Kelem, 3) = NoFSV(15)
                    NNelem(Kelem, 4) = NoFSV(10)
                    NNelem(Kelem, 5) = NoFSV(3)
                    NNelem(Kelem, 6) = NoFSV(2)
                    NNelem(Kelem, 7) = NoFSV(1)
                    NNelem(Kelem, 8) = NoFSV(9)
                    NNelem(Kelem, 9) = NoFSV(20)
                    NNelem(Kelem, 10) = NoFSV(16)
                    NNelem(Kelem, 11) = NoFSV(4)
                    NNelem(Kelem, 12) = NoFSV(8)
                    NNelem(Kelem, 13) = NoFSV(19)
                    NNelem(Kelem, 14) = NoFSV(18)
                    NNelem(Kelem, 15) = NoFSV(17)
                    NNelem(Kelem, 16) = NoFSV(11)
                    NNelem(Kelem, 17) = NoFSV(5)
                    NNelem(Kelem, 18) = NoFSV(6)
                    NNelem(Kelem, 19) = NoFSV(7)
                    NNelem(Kelem, 20) = NoFSV(12)

                Case 4
                    NNelem(Kelem, 1) = NoFSV(7)
                    NNelem(Kelem, 2) = NoFSV(6)
                    NNelem(Kelem, 3) = NoFSV(5)
                    NNelem(Kelem, 4) = NoFSV(11)
                    NNelem(Kelem, 5) = NoFSV(17)
                    NNelem(Kelem, 6) = NoFSV(18)
                    NNelem(Kelem, 7) = NoFSV(19)
                    NNelem(Kelem, 8) = NoFSV(12)
                    NNelem(Kelem, 9) = NoFSV(8)
                    NNelem(Kelem, 10) = NoFSV(4)
                    NNelem(Kelem, 11) = NoFSV(16)
                    NNelem(Kelem, 12) = NoFSV(20)
                    NNelem(Kelem, 13) = NoFSV(1)
                    NNelem(Kelem, 14) = NoFSV(2)
                    NNelem(Kelem, 15) = NoFSV(3)
                    NNelem(Kelem, 16) = NoFSV(10)
                    NNelem(Kelem, 17) = NoFSV(15)
                    NNelem(Kelem, 18) = NoFSV(14)
                    NNelem(Kelem, 19) = NoFSV(13)
                    NNelem(Kelem, 20) = NoFSV(9)

                Case 5
                    NNelem(Kelem, 1) = NoFSV(3)
                    NNelem(Kelem, 2) = NoFSV(10)
                    NNelem(Kelem, 3) = NoFSV(15)
                    NNelem(Kelem, 4) = NoFSV(16)
                    NNelem(Kelem, 5) = NoFSV(17)
                    NNelem(Kelem, 6) = NoFSV(11)
                    NNelem(Kelem, 7) = NoFSV(5)
                    NNelem(Kelem, 8) = NoFSV(4)
                    NNelem(Kelem, 9) = NoFSV(2)
                    NNelem(Kelem, 10) = NoFSV(14)
                    NNelem(Kelem, 11) = NoFSV(18)
                    NNelem(Kelem, 12) = NoFSV(6)
                    NNelem(Kelem, 13) = NoFSV(1)
                    NNelem(Kelem, 14) = NoFSV(9)
                    NNelem(Kelem, 15) = NoFSV(13)
                    NNelem(Kelem, 16) = NoFSV(20)
                    NNelem(Kelem, 17) = NoFSV(19)
                    NNelem(Kelem, 18) = NoFSV(12)
                    NNelem(Kelem, 19) = NoFSV(7)
                    NNelem(Kelem, 20) = NoFSV(8)

                Case 6
                    NNelem(Kelem, 1) = NoFSV(13)
                    NNelem(Kelem, 2) = NoFSV(9)
                    NNelem(Kelem, 3) = NoFSV(1)
                    NNelem(Kelem, 4) = NoFSV(8)
                    NNelem(Kelem, 5) = NoFSV(7)
                    NNelem(Kelem, 6) = NoFSV(12)
                    NNelem(Kelem, 7) = NoFSV(19)
                    NNelem(Kelem, 8) = NoFSV(20)
                    NNelem(Kelem, 9) = NoFSV(14)
                    NNelem(Kelem, 10) = NoFSV(2)
                    NNelem(Kelem, 11) = NoFSV(6)
                    NNelem(Kelem, 12) = NoFSV(18)
                    NNelem(Kelem, 13) = NoFSV(15)
                    NNelem(Kelem, 14) = NoFSV(10)
                    NNelem(Kelem, 15) = NoFSV(3)
                    NNelem(Kelem, 16) = NoFSV(4)
                    NNelem(Kelem, 17) = NoFSV(5)
                    NNelem(Kelem, 18) = NoFSV(11)
                    NNelem(Kelem, 19) = NoFSV(17)
                    NNelem(Kelem, 20) = NoFSV(16)

                ' Rotates within groups: entries 1 to 8 and 13 to 20 shift by two places, and 9 to
                ' 12 by one. For example, new 1 is old 7 and new 3 is old 1.
                Case 7
                    NNelem(Kelem, 1) = NoFSV(7)
                    NNelem(Kelem, 2) = NoFSV(8)
                    NNelem(Kelem, 3) = NoFSV(1)
                    NNelem(Kelem, 4) = NoFSV(2)
                    NNelem(Kelem, 5) = NoFSV(3)
                    NNelem(Kelem, 6) = NoFSV(4)
                    NNelem(Kelem, 7) = NoFSV(5)
                    NNelem(Kelem, 8) = NoFSV(6)
                    NNelem(Kelem, 9) = NoFSV(12)
                    NNelem(Kelem, 10) = NoFSV(9)
                    NNelem(Kelem, 11) = NoFSV(10)
                    NNelem(Kelem, 12) = NoFSV(11)
                    NNelem(Kelem, 13) = NoFSV(19)
                    NNelem(Kelem, 14) = NoFSV(20)
                    NNelem(Kelem, 15) = NoFSV(13)
                    NNelem(Kelem, 16) = NoFSV(14)
                    NNelem(Kelem, 17) = NoFSV(15)
                    NNelem(Kelem, 18) = NoFSV(16)
                    NNelem(Kelem, 19) = NoFSV(17)
                    NNelem(Kelem, 20) = NoFSV(18)

                ' The reverse of case 7: new 1 is old 3 and new 9 is old 10, so applying case 7
                ' and then case 8 returns the original order.
                Case 8
                    NNelem(Kelem, 1) = NoFSV(3)
                    NNelem(Kelem, 2) = NoFSV(4)
                    NNelem(Kelem, 3) = NoFSV(5)
                    NNelem(Kelem, 4) = NoFSV(6)
                    NNelem(Kelem, 5) = NoFSV(7)
                    NNelem(Kelem, 6) = NoFSV(8)
                    NNelem(Kelem, 7) = NoFSV(1)
                    NNelem(Kelem, 8) = NoFSV(2)
                    NNelem(Kelem, 9) = NoFSV(10)
                    NNelem(Kelem, 10) = NoFSV(11)
                    NNelem(Kelem, 11) = NoFSV(12)
                    NNelem(Kelem, 12) = NoFSV(9)
                    NNelem(Kelem, 13) = NoFSV(15)
                    NNelem(Kelem, 14) = NoFSV(16)
                    NNelem(Kelem, 15) = NoFSV(17)
                    NNelem(Kelem, 16) = NoFSV(18)
                    NNelem(Kelem, 17) = NoFSV(19)
                    NNelem(Kelem, 18) = NoFSV(20)
                    NNelem(Kelem, 19) = NoFSV(13)
                    NNelem(Kelem, 20) = NoFSV(14)

                ' Rotates entries 1 to 8 and 13 to 20 by four places and 9 to 12 by two, so
                ' applying it twice gives the original order.
                Case 9
                    NNelem(Kelem, 1) = NoFSV(5)
                    NNelem(Kelem, 2) = NoFSV(6)
                    NNelem(Kelem, 3) = NoFSV(7)
                    NNelem(Kelem, 4) = NoFSV(8)
                    NNelem(Kelem, 5) = NoFSV(1)
                    NNelem(Kelem, 6) = NoFSV(2)
                    NNelem(Kelem, 7) = NoFSV(3)
                    NNelem(Kelem, 8) = NoFSV(4)
                    NNelem(Kelem, 9) = NoFSV(11)
                    NNelem(Kelem, 10) = NoFSV(12)
                    NNelem(Kelem, 11) = NoFSV(9)
                    NNelem(Kelem, 12) = NoFSV(10)
                    NNelem(Kelem, 13) = NoFSV(17)
                    NNelem(Kelem, 14) = NoFSV(18)
                    NNelem(Kelem, 15) = NoFSV(19)
                    NNelem(Kelem, 16) = NoFSV(20)
                    NNelem(Kelem, 17) = NoFSV(13)
                    NNelem(Kelem, 18) = NoFSV(14)
                    NNelem(Kelem, 19) = NoFSV(15)
                    NNelem(Kelem, 20) = NoFSV(16)
            End Select

        Next Kelem
        ' Marks the shared structure data as changed; it is set even when the user declines the
        ' file output.
        KdataChange = 1

        '終了
        If MsgBox("要素の面番号を変更しました。" & vbCrLf & "新しい構造データをファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認") = MsgBoxResult.Yes Then
            ' Set before the AnalDat6 form is created and shown.
            InOut = 1
            Dim f7 As New AnalDat6
            f7.Show()
        End If
        ' Closes after the dialog in both branches; NNelem has already been rewritten, so later
        ' code sees the new order whether or not a file was written.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel closes without reading the text boxes, so NNelem and the fields stay as they were.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止ボタン
        Me.Close()
    End Sub

End Class
