''' <summary>
''' Sets a boundary condition on every outer face that lies on one plane of the model's extent
''' (X, Y or Z minimum or maximum): a fixed/free face condition from BoundSVal(j, 1) and
''' BoundSVal(j, 2) for variable j, or, for KindField 0 and 1, a flux face of density
''' BoundSVal(1, 2). KindBoundS keeps the kind chosen.
''' </summary>
Public Class ElMa3DDat7

    ''' <summary>
    ''' Number of variables per face: Ndim for KindField 0 to 2 and 4 for KindField 3. Load sets it,
    ''' and KindDisp and Button1 read it.
    ''' </summary>
    Dim Nd As Integer

    ' The fixed/free and value boxes of variable j.
    Private Function FixBox(ByVal j As Integer) As TextBox
        ' Boxes are found by name: variable j uses TextBox(2j-1) for fixed/free and TextBox(2j)
        ' for its value, so j = 3 gives TextBox5 and TextBox6.
        Return Me.Controls("TextBox" & LTrim(Str(2 * j - 1)))
    End Function
    Private Function ValBox(ByVal j As Integer) As TextBox
        Return Me.Controls("TextBox" & LTrim(Str(2 * j)))
    End Function

    Private Sub ElMa3DDat7_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim j As Integer
        Dim vname() As String
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー")
            Me.Close()
            Exit Sub
        End If
        ' Variable names as in ElMa3DDraw2's face table.
        Select Case KindField
            Case 0
                RadioButton1.Text = "電位固定･非固定の面"
                RadioButton2.Text = "電束固定境界の面"
                vname = New String() {"電位"}
            Case 1
                RadioButton1.Text = "磁位固定･非固定の面"
                RadioButton2.Text = "磁束固定境界の面"
                vname = New String() {"磁位"}
            Case 2
                RadioButton1.Text = "Ａ固定･非固定の面"
                vname = New String() {"Ａx", "Ａy", "Ａz"}
            Case Else
                RadioButton1.Text = "変数固定･非固定の面"
                vname = New String() {"Ａx", "Ａy", "Ａz", "電位"}
        End Select
        ' Nd must be set before KindDisp runs, since KindDisp hides every row past Nd.
        If KindField < 3 Then Nd = Ndim Else Nd = 4
        For j = 1 To 4
            ' vname has 1, 3 or 4 entries, and Math.Min repeats the last name for higher j, so
            ' KindField 0 labels all four rows 電位. Row j uses Label(2j+1) and Label(2j+2); for
            ' example, j = 2 uses Label5 and Label6.
            Me.Controls("Label" & LTrim(Str(2 * j + 1))).Text = vname(Math.Min(j, vname.Length) - 1) & "拘束"
            Me.Controls("Label" & LTrim(Str(2 * j + 2))).Text = vname(Math.Min(j, vname.Length) - 1) & "値"
            ' All four rows are filled from BoundSVal whatever Nd is; KindDisp hides the unused
            ' ones.
            FixBox(j).Text = LTrim(Str(BoundSVal(j, 1)))
            ValBox(j).Text = LTrim(Str(BoundSVal(j, 2)))
        Next
        ' Only KindField 0 and 1 have the flux kind. For KindField 2 and 3 the fixed/free kind is
        ' checked even when KindBoundS is 1.
        RadioButton2.Visible = KindField < 2
        If KindBoundS > 0 And KindField < 2 Then
            RadioButton2.Checked = True
        Else
            RadioButton1.Checked = True
        End If
        ' RadioButton3 to RadioButton8 are the six planes in the order x min, x max, y min, y max,
        ' z min, z max. Button1 turns the checked one into kb.
        RadioButton3.Checked = True
        KindDisp()
    End Sub

    ' Shows the boxes of the kind chosen: a fixed/free and a value box per variable, or the density.
    Private Sub KindDisp()
        Dim j As Integer
        ' In flux mode only row 1's value box stays visible and is used for the flux density. All
        ' fixed/free boxes are hidden.
        Dim flux As Boolean = RadioButton2.Checked
        For j = 1 To 4
            Me.Controls("Label" & LTrim(Str(2 * j + 1))).Visible = j <= Nd And Not flux
            FixBox(j).Visible = j <= Nd And Not flux
            Me.Controls("Label" & LTrim(Str(2 * j + 2))).Visible = j <= Nd And (j = 1 Or Not flux)
            ValBox(j).Visible = j <= Nd And (j = 1 Or Not flux)
        Next
        If flux Then
            If KindField = 0 Then
                Label2.Text = "電束密度ｑ：流出が正"
                Label4.Text = "電束密度ｑ"
            Else
                Label2.Text = "磁束密度ｑ：流出が正"
                Label4.Text = "磁束密度ｑ"
            End If
        Else
            Label2.Text = "［拘束区分］0:非固定、1:固定"
            ' Label4 is rebuilt from Label3 because flux mode overwrote it; for example, 電位拘束
            ' becomes 電位値.
            Label4.Text = Label3.Text.Replace("拘束", "値")
        End If
    End Sub

    ''' <summary>
    ''' RadioButton1 and RadioButton2 form one group, so RadioButton2's change event alone covers a
    ''' switch in either direction.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        KindDisp()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, j, k, kb, kaxis, ncount, ndup, Jset As Integer
        Dim rlen, deps, pv As Single
        ' kapp(j, k) = 1 marks face k of element j as lying on the chosen plane.
        Dim kapp(Nelem, 6) As Integer
        If RadioButton2.Checked Then KindBoundS = 1 Else KindBoundS = 0
        ' Only the first Nd rows are stored. Rows past Nd keep their earlier BoundSVal values.
        For j = 1 To Nd
            BoundSVal(j, 1) = Val(FixBox(j).Text)
            BoundSVal(j, 2) = Val(ValBox(j).Text)
        Next
        ' The checked button RadioButton(kb+2) in GroupBox2 gives kb.
        For kb = 1 To 6
            If CType(Me.GroupBox2.Controls("RadioButton" & LTrim(Str(kb + 2))), RadioButton).Checked Then Exit For
        Next

        '外表面の抽出（ElMa3DDat5.InitialSetと同じ）
        ReDim KdrawElem(Nelem)
        ReDim KSelem(Nelem, 6)
        For j = 1 To Nelem
            KdrawElem(j) = 1
        Next j
        ' KdrawElem and KSelem are rebuilt here, replacing whatever the viewer had set, before the
        ' extents and the face length are computed.
        AxisCheck(1, Nelem, Rlenmax)
        InnerCheck2(1, Nelem)
        SLengthCalc(Jset, rlen)
        ' This is the on-plane tolerance; for example, rlen = 100 gives deps = 0.001 × 10 = 0.01.
        deps = 0.001 * Math.Sqrt(rlen)
        ' kb 1 and 2 give the x axis, 3 and 4 the y axis, 5 and 6 the z axis; odd kb takes the
        ' minimum. For example, kb = 4 gives kaxis = 5 \ 2 = 2 and pv = AxisMax(2).
        kaxis = (kb + 1) \ 2
        If kb Mod 2 = 1 Then pv = AxisMin(kaxis) Else pv = AxisMax(kaxis)

        '指定面上の外表面
        ncount = 0
        For j = 1 To Nelem
            For k = 1 To 6
                ' Only faces with KSelem(j, k) = 0 are tested.
                If KSelem(j, k) > 0 Then Continue For
                SurfaceSet(j, k, KsurfPoint)
                kapp(j, k) = 1
                ' The face is tested at KsurfPoint 1, 3, 5 and 7. A single point farther than deps
                ' from pv clears the mark. rlen is reused here; deps has already been taken from
                ' it.
                For i = 1 To 7 Step 2
                    Select Case kaxis
                        Case 1
                            rlen = Xdata(KsurfPoint(i))
                        Case 2
                            rlen = Ydata(KsurfPoint(i))
                        Case 3
                            rlen = Zdata(KsurfPoint(i))
                    End Select
                    If Math.Abs(rlen - pv) > deps Then kapp(j, k) = 0
                Next i
                ' ncount is the number of marked faces and is the amount by which the arrays grow.
                ncount += kapp(j, k)
            Next k
        Next j
        If ncount = 0 Then
            MsgBox("設定する面がありません！", MsgBoxStyle.OkOnly, "操作エラー")
            Exit Sub
        End If

        If KindBoundS = 0 Then
            '面の境界条件へ追加（ElMa3DDraw2.BSDatStoreSと同じ）
            Dim IPN(NboundS, 2), JPND(NboundS, 4) As Integer
            Dim PDVAL(NboundS, 4) As Single
            For i = 1 To NboundS
                IPN(i, 1) = NrestS(i, 1) : IPN(i, 2) = NrestS(i, 2)
                For k = 1 To Nd
                    JPND(i, k) = JdirectS(i, k) : PDVAL(i, k) = VdirectS(i, k)
                Next k
            Next i
            ReDim NrestS(NboundS + ncount, 2), JdirectS(NboundS + ncount, 4), VdirectS(NboundS + ncount, 4)
            For i = 1 To NboundS
                NrestS(i, 1) = IPN(i, 1) : NrestS(i, 2) = IPN(i, 2)
                For k = 1 To Nd
                    JdirectS(i, k) = JPND(i, k) : VdirectS(i, k) = PDVAL(i, k)
                Next k
            Next i
            j = NboundS
            For i = 1 To Nelem
                For k = 1 To 6
                    If kapp(i, k) > 0 Then
                        j += 1
                        NrestS(j, 1) = i : NrestS(j, 2) = k
                        For kb = 1 To Nd
                            ' Every new face gets the same values. Rows past Nd of JdirectS and
                            ' VdirectS stay 0.
                            JdirectS(j, kb) = BoundSVal(kb, 1) : VdirectS(j, kb) = BoundSVal(kb, 2)
                        Next kb
                    End If
                Next k
            Next i
            NboundS = j
            ' New rows are appended after the old ones. BSDatDupCheck then runs over the whole
            ' list, and NboundSb is taken from the count after it.
            BSDatDupCheck(ndup)
            NboundSb = NboundS
        Else
            '電束・磁束固定境界の面へ追加（ElMa3DDraw2.HDatStoreSと同じ）
            Dim IPN(Nflux, 2) As Integer
            Dim PDVAL(Nflux) As Single
            For i = 1 To Nflux
                IPN(i, 1) = KsurfFlux(i, 1) : IPN(i, 2) = KsurfFlux(i, 2) : PDVAL(i) = Pnorm(i)
            Next i
            ReDim KsurfFlux(Nflux + ncount, 2), Pnorm(Nflux + ncount)
            For i = 1 To Nflux
                KsurfFlux(i, 1) = IPN(i, 1) : KsurfFlux(i, 2) = IPN(i, 2) : Pnorm(i) = PDVAL(i)
            Next i
            j = Nflux
            For i = 1 To Nelem
                For k = 1 To 6
                    If kapp(i, k) > 0 Then
                        j += 1
                        ' Each face gets the density from row 1's value box.
                        KsurfFlux(j, 1) = i : KsurfFlux(j, 2) = k : Pnorm(j) = BoundSVal(1, 2)
                    End If
                Next k
            Next i
            Nflux = j
            ' As with the face conditions, the duplicate check sees old and new rows, and Nfluxb
            ' takes the count after it.
            HDatDupCheck(ndup)
            Nfluxb = Nflux
        End If
        KdataChange = 1

        AnalDat6.SaveAsk("外表面の境界条件を設定しました。")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
