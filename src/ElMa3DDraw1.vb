''' <summary>
''' Chooses the kind of data KmouseDset to set in ElMa3DDraw2: on the picked element and face
''' (KDrawDatMod = 0), or on everything inside the Ctrl-rectangle (KDrawDatMod = 1), which is
''' selected here first.
''' </summary>
Public Class ElMa3DDraw1

    Private Sub ElMa3DDraw1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim v As String
        If KDrawDatMod = 0 Then
            Label2.Text = "要素番号" & Str(KmouseElem) & "   面番号" & Str(KmouseSurf)
        Else
            Label2.Text = "矩形範囲のデータを一括設定します"
        End If
        ' Worded as ElMa3DDraw2 words its tables.
        Select Case KindField
            Case 0
                v = "電位"
            Case 1
                v = "磁位"
                RadioButton4.Text = "磁束固定境界の面"
            Case 2
                v = "Ａ"
            Case Else
                v = "変数"
        End Select
        RadioButton2.Text = v & "固定･非固定の節点"
        RadioButton3.Text = v & "固定･非固定の面"
        ' Flux faces only for KindField 0 and 1, node charges only for 0.
        RadioButton4.Visible = KindField < 2
        RadioButton5.Visible = KindField = 0
        RadioButton1.Checked = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim k1, k2, nd As Integer
        Dim msg As String = ""
        If RadioButton1.Checked Then
            KmouseDset = 1
        ElseIf RadioButton2.Checked Then
            KmouseDset = 2
        ElseIf RadioButton3.Checked Then
            KmouseDset = 3
        ElseIf RadioButton4.Checked Then
            KmouseDset = 4
        Else
            KmouseDset = 5
        End If
        ' Bulk mode: the selection that ElMa3DDraw2's bulk store reads, from the rectangle.
        If KDrawDatMod > 0 Then
            Select Case KmouseDset
                Case 1
                    ElemSearch(k1, k2)
                    If k1 = 0 Then msg = "設定する要素がありません！"
                Case 2, 5
                    PointSearch(nd)
                    If nd = 0 Then msg = "設定する節点がありません！"
                Case Else
                    ElemSearch3(nd)
                    If nd = 0 Then
                        msg = "設定する面がありません！"
                    Else
                        SurfPileCheck(nd)
                    End If
            End Select
            If msg <> "" Then
                MsgBox(msg, MsgBoxStyle.OkOnly, "操作エラー")
                Exit Sub
            End If
        End If
        Dim aa As New ElMa3DDraw2
        aa.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
