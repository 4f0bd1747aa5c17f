''' <summary>
''' Shows a three-dimensional finite-element mesh of a field model as shaded element faces in a
''' picture box, and lets the user rotate, pan, zoom, select faces and step back through earlier
''' views. Every redraw goes through DrawExecute. It reads the option controls, rebuilds the
''' boundary and load markers when flagged, recomputes the view when KparamChange is set, paints the
''' faces into the PicImage bitmap and records the settings in a nine-slot history. InitDrawExe
''' draws at scale 1 and resets pan and zoom, while ReDrawExe keeps them and copies the bitmap,
''' scaled, onto the control. The event handlers mostly set the shared flags InitFlag, KmouseDrag,
''' KindRot, KparamChange and ZRotate, then call one of these, so each handler must set its flags
''' before the draw call.
''' </summary>
Public Class ElMa3DDraw
    '   3次元電磁場結果表示用フォーム　     '１７．０８．２０１５(ver09.00)

    Dim PicImage As Bitmap
    ''' <summary>
    ''' InitFlag is 0 when DrawExecute must recompute the axis ranges (and, without a drag,
    ''' re-centre the model), and 2 once a view exists. KmouseDrag is 1 after a left press and 2
    ''' while a rubber-band frame is on screen. KparamChange 1 also resets the eye height, while 2
    ''' keeps it. Nstore is the history slot that the next stored view goes into.
    ''' </summary>
    Dim InitFlag, Kbackward, KdispBound, KdispElem, KdispLoad, KeyCtrl, _
                        KeyShift, KindRot, KmouseDrag, _
                        KparamChange, Nstore As Integer
    ''' <summary>
    ''' DrawRatio is the zoom factor and Xmove/Ymove the pan offset used when the bitmap is shown on
    ''' the control. Xm0/Ym0 hold the middle-button press point and Xm1/Ym1 the last previewed
    ''' point. Xmb/Ymb hold the left-button point.
    ''' </summary>
    Dim DrawRatio, Xm0, Ym0, Xm1, Ym1, Xmb, Ymb, Xmove, Ymove As Single
    Dim XYfocus As Rectangle
    ''' <summary>
    ''' History of drawn-element flags: row 0 to 8 is the history slot and the column is the element
    ''' number, sized in the Load handler.
    ''' </summary>
    Dim KdrawStore(,) As Integer
    ''' <summary>
    ''' Each (8) array holds one display setting per history slot 0 to 8, in step with the rows of
    ''' KdrawStore. KpointBound and KpointLoad are per-node flags set by CondSet.
    ''' </summary>
    Dim KdispBStore(8), KdispEStore(8), KdispLStore(8), KdispPStore(8), _
                        KdispSStore(8), KE1Store(8), KE2Store(8), _
                        KElemStore(8), KMatStore(8), KMDragStore(8), _
                        KmouseEStore(8), KmouseSStore(8), _
                        KpointBound() As Integer, KpointLoad() As Integer, _
                        KsizeStore(8) As Integer
    ''' <summary>
    ''' Per element and face (1 to 6) flags, set by CondSet and read by SurfaceDrawC2 to colour
    ''' restrained or flux faces.
    ''' </summary>
    Dim KsurfBound(,) As Integer, KsurfLoad(,) As Integer
    Dim DistFStore(8), HFactStore(8) As Single

    ''' <summary>
    ''' Returns the negated cross product of (x2−x1, y2−y1) and (xb−x1, yb−y1), which is twice the
    ''' signed triangle area with its sign flipped. For the edge (0,0)→(1,0), the point (0,1) gives
    ''' −1 and the point (0,−1) gives +1, and MouseElemSearch treats a negative result as the point
    ''' lying outside that edge.
    ''' </summary>
    Private Sub AreaCalc(ByRef area As Single, ByVal x1 As Single, ByVal y1 As Single, _
                        ByVal x2 As Single, ByVal y2 As Single, _
                        ByVal xb As Single, ByVal yb As Single)
        area = -x1 * y2 + y1 * x2 - x2 * yb + y2 * xb - xb * y1 + yb * x1
    End Sub

    ''' <summary>
    ''' Turns the node and face condition lists into the lookup flags read while drawing. It expects
    ''' DrawExecute to have just ReDim'd the target arrays, which leaves them zeroed, so only the
    ''' listed entries end up as 1.
    ''' </summary>
    Private Sub CondSet()
        Dim i, j, k, ndata, nsurf As Integer

        ' Each block is guarded by its count because DrawExecute only allocates the matching flag
        ' array when that count is positive.
        If NboundP > 0 Then
            For ndata = 1 To NboundP
                i = NrestP(ndata)
                KpointBound(i) = 1
            Next
        End If

        If NboundS > 0 Then
            For nsurf = 1 To NboundS
                ' Column 1 of each row is the element number and column 2 is the face number,
                ' matching the (Nelem, 6) shape of KsurfBound.
                j = NrestS(nsurf, 1)
                k = NrestS(nsurf, 2)
                KsurfBound(j, k) = 1
            Next
        End If

        If NelecP > 0 Then
            For ndata = 1 To NelecP
                i = KelecP(ndata)
                KpointLoad(i) = 1
            Next
        End If

        If Nflux > 0 Then
            For nsurf = 1 To Nflux
                j = KsurfFlux(nsurf, 1)
                k = KsurfFlux(nsurf, 2)
                KsurfLoad(j, k) = 1
            Next
        End If
    End Sub

    Private Sub DrawAreaSet()
        ' Leaves a 40-pixel margin on each side. For a 600×450 box the drawing area is x 40 to 560
        ' and y 40 to 410, so DrawExecute gets xlen 520 and ylen 370.
        Xlower = 40
        Xupper = PictureBox1.Width - 40
        Ylower = 40
        Yupper = PictureBox1.Height - 40
    End Sub

    Private Sub DrawExecute(ByRef gr As Graphics)
        Dim amsg As String
        Dim kelem, ke As Integer
        Dim ks, kmat, kpoint As Integer
        Dim dpix, dpiy, xlen, ylen, rlenset As Single
        Dim frm As Font = New Font("ＭＳ ゴシック", 10)
        Dim bh As Brush = New SolidBrush(Color.Black)

        ' A pending change rebuilds the marker arrays. ReDim without Preserve zeroes them, so
        ' flags from an earlier model cannot survive, and clearing KmouseDchange limits the
        ' rebuild to one draw per change.
        If KmouseDchange > 0 Then
            If NboundP > 0 Then ReDim KpointBound(Npoint)
            If NboundS > 0 Then ReDim KsurfBound(Nelem, 6)
            If NelecP > 0 Then ReDim KpointLoad(Npoint)
            If Nflux > 0 Then ReDim KsurfLoad(Nelem, 6)
            CondSet()
            KmouseDchange = 0
        End If

        dpix = gr.DpiX
        dpiy = gr.DpiY
        xlen = Xupper - Xlower  '  描画領域のＸ方向幅設定
        ylen = Yupper - Ylower  '  描画領域のＹ方向幅設定

        '   パラメータデータを入力
        Call ParamInp()

        ' A size below 1, for example from an empty text box, falls back to 8. The bold
        ' element-number size is then rounded up by 20%: 8 gives CInt(10.1) = 10.
        If KnumSize < 1 Then KnumSize = 8
        KnumSb = CInt(KnumSize * 1.2 + 0.5)

        If KdispENum > 0 Or KdispPNum > 0 Or KdispSNum > 0 Then
            KnumDisp = 1
        Else
            KnumDisp = 0
        End If

        ' A positive KdispMat hides every element of another material. A negative one hides only
        ' that material, so −2 hides material 2. With only one material the filter is skipped.
        If Nmat > 1 And KdispMat <> 0 Then
            If KdispMat > 0 Then
                For kelem = 1 To Nelem
                    If NumMat(kelem) <> KdispMat Then KdrawElem(kelem) = 0
                Next
            Else
                kmat = -KdispMat
                For kelem = 1 To Nelem
                    If NumMat(kelem) = kmat Then KdrawElem(kelem) = 0
                Next
            End If
        End If

        '     描画要素数の限定
        If KdispElem > 0 Then
            ' A single-element request clears every flag and draws only that element, narrowing
            ' the range KE1..KE2 to it.
            For kelem = 1 To Nelem
                KdrawElem(kelem) = 0
            Next
            KE1 = KdispElem : KE2 = KE1
            KdrawElem(KE1) = 1
        End If

        '     描画寸法の設定
        If InitFlag = 0 Then
            ' Axis ranges are recomputed only when InitFlag is 0. Rlenmax is taken only while
            ' still 0, so later zooms into a part keep the first overall model size as the scale
            ' for eye height and distance.
            AxisCheck(KE1, KE2, rlenset)
            If Rlenmax = 0 Then Rlenmax = rlenset
            '         中心の設定とモデル座標の再設定
            If KmouseDrag = 0 Then
                ' Only a fresh start (no drag) re-centres: the model coordinates become the data
                ' coordinates minus the centre of the bounding box, and ZRotate is passed to
                ' TmatrixCalD before the node coordinates are transformed.
                For ke = 1 To 3
                    CenterPos(ke) = 0.5 * (AxisMin(ke) + AxisMax(ke))
                Next
                For kpoint = 1 To Npoint
                    Xmodel(kpoint) = Xdata(kpoint) - CenterPos(1)
                    Ymodel(kpoint) = Ydata(kpoint) - CenterPos(2)
                    Zmodel(kpoint) = Zdata(kpoint) - CenterPos(3)
                Next
                ' With the default HFactor of 2 the eye height is twice Rlenmax.
                Eyeh = Rlenmax * HFactor
                Call TmatrixCalD(0, 0, ZRotate, TransMat)
                Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
            End If
        End If

        '     表示パラメーターが変更された時の描画準備処理
        If KparamChange > 0 Then
            ' KparamChange 2, which the rotate drag sets, keeps the current eye height; 1 resets
            ' it from HFactor.
            If KparamChange = 1 Then Eyeh = Rlenmax * HFactor
            ' With the default DistFactor of 3 the viewing distance is three times Rlenmax.
            Rlenmodel = Rlenmax * DistFactor
            Call CoordiChange(Rlenmodel)
            '       視点の設定
            Dim RorgX As Single = 0.8 * Rlenmax
            Call PerspecCalc(KE1, KE2, RorgX, Xview, Yview, Zview, Xscreen, Yscreen)
            Call AxisCheck2(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            '       寸法軸線の描画
            Call DrawScale(dpix, dpiy, xlen, ylen, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            ' A normal redraw reallocates KSelem and runs InnerCheck2. A rotation, resize or home
            ' redraw (KindRot 1) calls OuterReset instead and keeps KSelem.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                '         表面と外部となる要素面の処理
                Call InnerCheck2(KE1, KE2)
            Else
                Call OuterReset(KE1, KE2)
            End If
            ' EyeCheck and SurfSort run last, after the screen coordinates exist, and must precede
            ' drawing because SurfaceDrawC2 and MouseElemSearch walk the sorted KEorder/KSorder
            ' lists.
            Call EyeCheck(KE1, KE2)
            Call SurfSort(KE1, KE2)
        End If

        ' The text shows the coordinate ranges found by AxisCheck. The font and brush used for it
        ' are disposed before the face drawing, which creates its own.
        amsg = "X座標 " & Str(AxisMin(1)) & "～" & Str(AxisMax(1))
        amsg = amsg & "    Y座標 " & Str(AxisMin(2)) & "～" & Str(AxisMax(2))
        amsg = amsg & "    Z座標 " & Str(AxisMin(3)) & "～" & Str(AxisMax(3))
        gr.DrawString(amsg, frm, bh, 10, 10)
        frm.Dispose() : bh.Dispose()

        ' The plain face routine is used unless boundary or load markers are requested.
        If KdispBound = 0 And KdispLoad = 0 Then
            Call SurfaceDrawC(gr, KE1, KE2, 1)          '   要素立体面の描画（図心方式）
        Else
            Call SurfaceDrawC2(gr, KE1, KE2, 1)           '   要素立体面の描画（図心方式、境界条件付き）
        End If

        '   前面描画の記憶
        If KindRot = 0 And Kbackward = 0 Then
            ' Rotations (KindRot 1) and back-steps (Kbackward −1) store nothing. When the index
            ' has passed 8, slots 1 to 8 are moved down to 0 to 7 and the new view goes into slot
            ' 8. So with Nstore 9, the oldest slot 0 is dropped and the history keeps nine views.
            If Nstore > 8 Then
                Nstore = 8
                For kelem = 1 To Nstore
                    ke = kelem - 1
                    For ks = 1 To Nelem
                        KdrawStore(ke, ks) = KdrawStore(kelem, ks)
                    Next
                    KE1Store(ke) = KE1Store(kelem)
                    KE2Store(ke) = KE2Store(kelem)
                    KdispEStore(ke) = KdispEStore(kelem)
                    KdispPStore(ke) = KdispPStore(kelem)
                    KdispSStore(ke) = KdispSStore(kelem)
                    KElemStore(ke) = KElemStore(kelem)
                    KMatStore(ke) = KMatStore(kelem)
                    KMDragStore(ke) = KMDragStore(kelem)
                    KmouseEStore(ke) = KmouseEStore(kelem)
                    KmouseSStore(ke) = KmouseSStore(kelem)
                    KsizeStore(ke) = KsizeStore(kelem)
                    DistFStore(ke) = DistFStore(kelem)
                    HFactStore(ke) = HFactStore(kelem)
                    KdispBStore(ke) = KdispBStore(kelem)
                    KdispLStore(ke) = KdispLStore(kelem)
                Next
            End If

            ' Only the flags for the current range KE1..KE2 are stored, and Button6 restores
            ' exactly that range.
            For ks = KE1 To KE2
                KdrawStore(Nstore, ks) = KdrawElem(ks)
            Next
            KE1Store(Nstore) = KE1
            KE2Store(Nstore) = KE2
            KdispEStore(Nstore) = KdispENum
            KdispPStore(Nstore) = KdispPNum
            KdispSStore(Nstore) = KdispSNum
            KElemStore(Nstore) = KdispElem
            KMatStore(Nstore) = KdispMat
            KMDragStore(Nstore) = KmouseDrag
            KmouseEStore(Nstore) = KmouseElem
            KmouseSStore(Nstore) = KmouseSurf
            KsizeStore(Nstore) = KnumSize
            DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor
            KdispBStore(Nstore) = KdispBound
            KdispLStore(Nstore) = KdispLoad
        End If

        ' Both flags are cleared so the next draw does not redo view setup unless a handler sets
        ' them again.
        KparamChange = 0
        KindRot = 0

        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Draws the rubber-band frame between the two mouse corners. DrawReversibleFrame works in
    ''' screen coordinates, so the corners are normalised to upper-left and lower-right, then
    ''' converted from picture-box coordinates. Drawing the same frame twice restores the pixels,
    ''' which is how MouseMove erases the previous frame.
    ''' </summary>
    Private Sub DrawFocusRect2()
        Dim RectNew As Rectangle
        Dim ptUpperLeft, ptLowerRight As Point

        If Xmouse(1) <= Xmouse(2) Then
            ptUpperLeft.X = Xmouse(1)
            ptLowerRight.X = Xmouse(2)
        Else
            ptUpperLeft.X = Xmouse(2)
            ptLowerRight.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then
            ptUpperLeft.Y = Ymouse(1)
            ptLowerRight.Y = Ymouse(2)
        Else
            ptUpperLeft.Y = Ymouse(2)
            ptLowerRight.Y = Ymouse(1)
        End If

        ptUpperLeft = PictureBox1.PointToScreen(ptUpperLeft)
        ptLowerRight = PictureBox1.PointToScreen(ptLowerRight)

        RectNew.X = ptUpperLeft.X
        RectNew.Y = ptUpperLeft.Y
        RectNew.Width = ptLowerRight.X - ptUpperLeft.X
        RectNew.Height = ptLowerRight.Y - ptUpperLeft.Y

        ControlPaint.DrawReversibleFrame(RectNew, Color.DarkGray, FrameStyle.Dashed)
    End Sub

    Private Sub InitDrawExe()
        Dim gr As Graphics

        ' Draws into the shared bitmap at scale 1 and then resets zoom and pan. Setting InitFlag
        ' to 2 makes the following draws keep the current axis ranges and model position.
        PictureBox1.Image = PicImage
        gr = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        Call DrawExecute(gr)
        DrawRatio = 1
        InitFlag = 2
        Xmove = 0
        Ymove = 0
        gr.Dispose()

        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub MouseElemSearch(ByRef ke As Integer, ByRef ks As Integer, _
                            ByVal xb As Integer, ByVal yb As Integer)
        Dim Kcross, kside, nside, nsurf As Integer
        Dim nekeS, nside1, nside2 As Integer
        Dim side As Single

        ' The face outline has 8 points, and only the element kind 0 branch sets that count.
        If KindElem = 0 Then nside2 = 8

        ke = 0
        ks = 0

        '    描画範囲における描画立体面を含む要素の探索
        For nsurf = NSdraw To 1 Step -1
            ' Faces are tested from the last drawn to the first. The later-painted faces lie on
            ' top, so the first hit is the face the user sees.
            nside1 = KEorder(nsurf) : nekeS = KSorder(nsurf)
            If KindElem = 0 Then Call SurfaceSet(nside1, nekeS, KsurfPoint)
            Kcross = 0
            ' The previous point starts as the last outline point, so the loop also tests the
            ' closing edge from point 8 back to point 1.
            nside = KsurfPoint(nside2)
            Dim nx1 As Single = Xscreen(nside) : Dim ny1 As Single = Yscreen(nside)
            Call XYCalc(nx1, ny1)
            For kside = 1 To nside2
                Dim nx2 As Single = nx1 : Dim ny2 As Single = ny1
                nside = KsurfPoint(kside)
                nx1 = Xscreen(nside) : ny1 = Yscreen(nside)
                Call XYCalc(nx1, ny1)
                ' The point lies inside only if no edge gives a negative value; a point exactly on
                ' an edge (0) still counts as inside.
                Call AreaCalc(side, nx2, ny2, nx1, ny1, xb, yb)
                If side < 0 Then Kcross = -1 : Exit For
            Next

            ' If nothing is hit, ke and ks stay 0, and the right-click handler then does nothing.
            If Kcross = 0 Then
                ke = nside1 : ks = nekeS : Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the current settings into the text boxes and check boxes, the reverse of ParamInp. It
    ''' is used at load and after a history step, so that the next ParamInp reads back the same
    ''' values.
    ''' </summary>
    Private Sub ParamDisp()

        TextDispAll()

        If KdispENum = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        If KdispPNum = 0 Then
            CheckBox2.Checked = False
        Else
            CheckBox2.Checked = True
        End If
        If KdispSNum = 0 Then
            CheckBox3.Checked = False
        Else
            CheckBox3.Checked = True
        End If

        ' The labels depend on the field kind. For kinds 2 and 3 the load box is hidden, so
        ' KdispLoad follows its checked state, which this method sets from KdispLoad.
        Select Case KindField
            Case 0
                CheckBox4.Text = "電位固定・非固定部分（緑色）"
                CheckBox5.Text = "電束固定面・電荷節点（赤色）"
            Case 1
                CheckBox4.Text = "磁位固定・非固定部分（緑色）"
                CheckBox5.Text = "磁束固定面（赤色）"
            Case 2
                CheckBox4.Text = "Ａ固定・非固定部分（緑色）"
                CheckBox5.Visible = False
            Case 3
                CheckBox4.Text = "変数固定・非固定部分（緑色）"
                CheckBox5.Visible = False
        End Select

        If KdispBound = 0 Then
            CheckBox4.Checked = False
        Else
            CheckBox4.Checked = True
        End If
        If KdispLoad = 0 Then
            CheckBox5.Checked = False
        Else
            CheckBox5.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Every draw reads the controls, so any value a handler sets must also be written into the
    ''' controls or it is overwritten here.
    ''' </summary>
    Private Sub ParamInp()

        Call TextInputAll()

        If CheckBox1.Checked = True Then
            KdispENum = 1
        Else
            KdispENum = 0
        End If
        If CheckBox2.Checked = True Then
            KdispPNum = 1
        Else
            KdispPNum = 0
        End If
        If CheckBox3.Checked = True Then
            KdispSNum = 1
        Else
            KdispSNum = 0
        End If
        If CheckBox4.Checked = True Then
            KdispBound = 1
        Else
            KdispBound = 0
        End If
        If CheckBox5.Checked = True Then
            KdispLoad = 1
        Else
            KdispLoad = 0
        End If

    End Sub

    ''' <summary>
    ''' Redraws the bitmap at scale 1, then paints it onto the control with the current DrawRatio
    ''' and pan offset, so zoom and pan survive a redraw, unlike with InitDrawExe.
    ''' </summary>
    Private Sub ReDrawExe()
        Dim gr, graph As Graphics
        Dim pwidth, pheight As Integer

        PictureBox1.Image = PicImage
        gr = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        Call DrawExecute(gr)
        gr.Dispose()

        graph = PictureBox1.CreateGraphics()
        ' For example, DrawRatio 1.21 on a 600×450 bitmap paints a 726×545 image at (Xmove,
        ' Ymove).
        pwidth = CInt(DrawRatio * PicImage.Width)
        pheight = CInt(DrawRatio * PicImage.Height)
        graph.Clear(Color.White)
        graph.DrawImage(PicImage, Xmove, Ymove, pwidth, pheight)
        graph.Dispose()

        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Paints each visible face in sorted order. It fills it by material, overlays the green and
    ''' red condition colours, draws node circles and adds number labels. Finally it labels the face
    ''' picked by right-click.
    ''' </summary>
    Private Sub SurfaceDrawC2(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal kind As Integer)
        '    有限立体要素の立体面による表示
        Dim amsg As String
        Dim frm As Font = New Font("ＭＳ ゴシック", KnumSize)
        Dim frm2 As Font = New Font("ＭＳ ゴシック", KnumSb, FontStyle.Bold)
        Dim xf, xf0, yf, yf0 As Single
        Dim nekeS, nkf, knode, ke, nsurf As Integer
        Dim knrange, kref, kSside As Integer
        Dim nfreePA, nface, nfreeVol As Integer

        ' For element kind 0 a face has 8 outline points and an element 20 nodes; the label
        ' centroids below average over these counts.
        If KindElem = 0 Then
            kSside = 8
            nfreeVol = 20
        End If

        '     立体面の描画
        For nsurf = 1 To NSdraw
            ke = KEorder(nsurf) : nekeS = KSorder(nsurf)
            If KindElem = 0 Then Call SurfaceSet(ke, nekeS, KsurfPoint)  ' ８節点六面体要素の表面の節点設定

            '       立体面の次元数の場合
            For nkf = 1 To kSside
                nfreePA = KsurfPoint(nkf)      ' 要素面上の節点番号
                xf = Xscreen(nfreePA) : yf = Yscreen(nfreePA)
                Call XYCalc(xf, yf)
                Xdraw(nkf) = xf : Ydraw(nkf) = yf    '  描画点のデータの設定
            Next

            ' Colours cycle through 7 entries by material number: material 1 is white, 2 light
            ' blue, 8 white again.
            nface = (NumMat(ke) - 1) Mod 7      ' 材料番号
            Select Case nface
                Case 0
                    Call PaintExe(gr, kSside, Color.White, kind)
                Case 1
                    Call PaintExe(gr, kSside, Color.LightBlue, kind)
                Case 2
                    Call PaintExe(gr, kSside, Color.LightGreen, kind)
                Case 3
                    Call PaintExe(gr, kSside, Color.LightCyan, kind)
                Case 4
                    Call PaintExe(gr, kSside, Color.LightPink, kind)
                Case 5
                    Call PaintExe(gr, kSside, Color.LightYellow, kind)
                Case 6
                    Call PaintExe(gr, kSside, Color.LightGray, kind)
            End Select

            ' The condition overlays are painted after the material fill, so a restrained face
            ' shows green and a flux face shows red. When both are present, red is painted last
            ' and covers the green.
            If KdispBound > 0 And NboundS > 0 Then
                If KsurfBound(ke, nekeS) > 0 Then
                    Call PaintExe(gr, kSside, Color.Green, kind)
                End If
            End If
            If KdispLoad > 0 And Nflux > 0 Then
                If KsurfLoad(ke, nekeS) > 0 Then
                    Call PaintExe(gr, kSside, Color.Red, kind)
                End If
            End If
            If KdispBound > 0 And NboundP > 0 Then
                For nkf = 1 To kSside
                    nfreePA = KsurfPoint(nkf)
                    If KpointBound(nfreePA) > 0 Then
                        xf = Xdraw(nkf) : yf = Ydraw(nkf)
                        ' Restrained nodes get a green circle of radius 4 and loaded nodes a red
                        ' circle of radius 6, so a node with both shows two rings.
                        xf0 = 4 : yf0 = 2 * xf0
                        gr.DrawEllipse(Pens.Green, xf - xf0, yf - xf0, yf0, yf0)
                    End If
                Next
            End If
            If KdispLoad > 0 And NelecP > 0 Then
                For nkf = 1 To kSside
                    nfreePA = KsurfPoint(nkf)
                    If KpointLoad(nfreePA) > 0 Then
                        xf = Xdraw(nkf) : yf = Ydraw(nkf)
                        xf0 = 6 : yf0 = 2 * xf0
                        gr.DrawEllipse(Pens.Red, xf - xf0, yf - xf0, yf0, yf0)
                    End If
                Next
            End If

            '       番号の表示
            If KnumDisp > 0 Then
                ' The outline points are summed even when node numbers are off, because the face
                ' label sits at their average position.
                xf0 = 0 : yf0 = 0
                For nkf = 1 To kSside
                    xf0 = xf0 + Xdraw(nkf) : yf0 = yf0 + Ydraw(nkf)
                    If KdispPNum > 0 Then
                        nfreePA = KsurfPoint(nkf)
                        xf = Xdraw(nkf) : yf = Ydraw(nkf)
                        amsg = LTrim(Str(nfreePA))
                        gr.DrawString(amsg, frm, Brushes.Black, xf, yf)
                    End If
                Next
                If KdispSNum > 0 Then
                    xf = xf0 / kSside : yf = yf0 / kSside
                    amsg = "(" & LTrim(Str(nekeS)) & ")"
                    gr.DrawString(amsg, frm, Brushes.Black, xf, yf)
                End If
                ' The element number is drawn in the larger bold font at the average screen
                ' position of all 20 nodes of the element.
                If KdispENum > 0 Then
                    xf0 = 0 : yf0 = 0
                    For knrange = 1 To nfreeVol
                        knode = NNelem(ke, knrange)
                        xf = Xscreen(knode) : yf = Yscreen(knode)
                        Call XYCalc(xf, yf)
                        xf0 = xf0 + xf : yf0 = yf0 + yf
                    Next
                    xf = xf0 / nfreeVol : yf = yf0 / nfreeVol
                    amsg = LTrim(Str(ke))
                    gr.DrawString(amsg, frm2, Brushes.Black, xf, yf)
                End If
            End If
        Next

        '    立体面選択の場合の追加描画
        If k1 <= KmouseElem And KmouseElem <= k2 Then
            ' The selection is labelled only if it lies in the drawn range and is still among the
            ' sorted faces. KmouseElem 0 (no selection) fails the range check because k1 is at
            ' least 1.
            kref = 0
            For nsurf = 1 To NSdraw
                ke = KEorder(nsurf) : nekeS = KSorder(nsurf)
                If ke = KmouseElem And nekeS = KmouseSurf Then
                    kref = 1 : Exit For
                End If
            Next

            ' The picked face gets node, face and element labels whatever the check boxes say,
            ' drawn on top of the fill that is already there.
            If kref > 0 Then
                '       立体面の描画
                If KindElem = 0 Then Call SurfaceSet(ke, nekeS, KsurfPoint)   '   ８節点六面体表面の節点設定
                '         立体面の次元数の場合
                For nkf = 1 To kSside
                    nfreePA = KsurfPoint(nkf)      ' 要素面上の節点番号
                    xf = Xscreen(nfreePA) : yf = Yscreen(nfreePA)
                    Call XYCalc(xf, yf)
                    Xdraw(nkf) = xf : Ydraw(nkf) = yf    '  描画点のデータの設定
                Next
                xf0 = 0 : yf0 = 0
                For nkf = 1 To kSside
                    xf0 = xf0 + Xdraw(nkf) : yf0 = yf0 + Ydraw(nkf)
                    nfreePA = KsurfPoint(nkf)      ' 要素面上の節点番号
                    xf = Xdraw(nkf) : yf = Ydraw(nkf)
                    amsg = LTrim(Str(nfreePA))
                    gr.DrawString(amsg, frm, Brushes.Black, xf, yf)
                Next
                xf = xf0 / kSside : yf = yf0 / kSside
                amsg = "(" & LTrim(Str(nekeS)) & ")"
                gr.DrawString(amsg, frm, Brushes.Black, xf, yf)
                '         要素番号の表示
                xf0 = 0 : yf0 = 0
                For knrange = 1 To nfreeVol
                    knode = NNelem(ke, knrange)
                    xf = Xscreen(knode) : yf = Yscreen(knode)
                    Call XYCalc(xf, yf)
                    xf0 = xf0 + xf : yf0 = yf0 + yf
                Next
                xf = xf0 / nfreeVol : yf = yf0 / nfreeVol
                amsg = LTrim(Str(ke))
                gr.DrawString(amsg, frm2, Brushes.Black, xf, yf)
            End If
        End If
        frm.Dispose() : frm2.Dispose()

    End Sub

    Private Sub TextDispAll()

        TextBox1.Text = LTrim(Str(DistFactor))
        TextBox2.Text = LTrim(Str(HFactor))
        TextBox3.Text = LTrim(Str(KdispElem))
        TextBox5.Text = LTrim(Str(KnumSize))
        TextBox6.Text = LTrim(Str(KdispMat))

    End Sub

    ''' <summary>
    ''' Reads the parameter text boxes and sets KparamChange to 1 when the material filter, element
    ''' filter, distance factor or height factor differs from before. The old values are kept only
    ''' after the first draw (InitFlag &gt; 0), and a change of number size alone triggers no view
    ''' recalculation.
    ''' </summary>
    Private Sub TextInputAll()
        Dim k As Integer
        Dim kmat, kele As Integer
        Dim pdist, rprev() As Single

        If InitFlag > 0 Then
            kmat = KdispMat
            kele = KdispElem
            ReDim rprev(2)
            rprev(1) = DistFactor
            rprev(2) = HFactor
        End If

        '   一般制御データの入力
        DistFactor = Val(TextBox1.Text)
        ' Val gives 0 for text it cannot parse, so an invalid entry turns a filter off and a
        ' factor to 0.
        HFactor = Val(TextBox2.Text)
        KdispElem = Val(TextBox3.Text)
        KnumSize = Val(TextBox5.Text)
        KdispMat = Val(TextBox6.Text)

        ' A material number above Nmat is replaced by 0 (no filter) and written back to the box.
        ' Negative values pass unchecked.
        If KdispMat > Nmat Then
            KdispMat = 0
            TextBox6.Text = LTrim(Str(0))
        End If

        ' In the same way, an element number above Nelem resets to 0, which means all elements.
        If KdispElem > Nelem Then
            KdispElem = 0
            TextBox3.Text = LTrim(Str(0))
        End If

        If InitFlag > 0 Then
            '       パラメーター更新の有無の判定
            If kmat <> KdispMat Or kele <> KdispElem Then
                KparamChange = 1
            Else
                ' The loop stops at the first factor that differs, since one change is enough to
                ' set the flag.
                For k = 1 To 2
                    Select Case k
                        Case 1 : pdist = DistFactor
                        Case 2 : pdist = HFactor
                    End Select
                    If pdist <> rprev(k) Then KparamChange = 1 : Exit For
                Next
            End If
        End If

    End Sub

#Region " イベント処理 "

    Private Sub Button1_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles Button1.Click
        '  コピー印刷ボタンにより、描画イメージの印刷を実行
        PrintDocument1.Print()                  '  描画図の印刷

        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, _
                   ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, _
                         ByVal e As System.EventArgs) Handles Button3.Click
        Dim kelem As Integer

        ' Shows the whole model again: every element is flagged, a new history slot is opened, and
        ' InitFlag 0 with no drag makes DrawExecute recompute the axes and re-centre with a 30
        ' rotation about Z.
        KE1 = 1 : KE2 = Nelem
        For kelem = 1 To Nelem
            KdrawElem(kelem) = 1
        Next

        Nstore = Nstore + 1
        InitFlag = 0                    '  イニシャライズの解除
        KmouseDrag = 0
        KindRot = 0
        KparamChange = 1
        ZRotate = 30
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Redraws the present selection without recomputing axes, centre or rotation (ZRotate 0), and
    ''' opens a new history slot.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        InitFlag = 2
        ZRotate = 0
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) Handles Button5.Click
        Dim flo As Single
        '  データ設定の標準化
        flo = DistFactor
        ' DistFactor and HFactor are only written to the text boxes by TextDispAll, which the next
        ' ParamInp reads back. KparamChange is set only if a value really changed, so a repeated
        ' press does not force view recalculation.
        DistFactor = 3
        If flo <> DistFactor Then KparamChange = 1
        flo = HFactor
        HFactor = 2
        If flo <> HFactor Then KparamChange = 1
        ' KnumSize must also go through TextDispAll, since ParamInp reads it from TextBox5 at
        ' every draw.
        KnumSize = 8            ' 番号用文字サイズの標準化
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
        CheckBox4.Checked = False
        CheckBox5.Checked = False
        Call TextDispAll()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) Handles Button6.Click
        Dim ks, kmd As Integer
        ' Steps back one view. The drag flag of the slot being left picks the redraw mode, the
        ' settings come from the slot below, and Kbackward stops DrawExecute from recording this
        ' redraw. With Nstore 1 the view comes from slot 0 and Nstore ends at 0, after which the
        ' button does nothing.
        If Nstore > 0 Then                  '   ひとつ前の画像の表示
            Kbackward = -1
            kmd = KMDragStore(Nstore)
            Nstore = Nstore - 1
            KE1 = KE1Store(Nstore) : KE2 = KE2Store(Nstore)
            KdispENum = KdispEStore(Nstore) : KdispPNum = KdispPStore(Nstore) : KdispSNum = KdispSStore(Nstore)
            KdispElem = KElemStore(Nstore) : KdispMat = KMatStore(Nstore)
            KmouseElem = KmouseEStore(Nstore) : KmouseSurf = KmouseSStore(Nstore)
            KnumSize = KsizeStore(Nstore) : DistFactor = DistFStore(Nstore) : HFactor = HFactStore(Nstore)
            KdispBound = KdispBStore(Nstore) : KdispLoad = KdispLStore(Nstore)
            Call ParamDisp()
            For ks = KE1 To KE2
                KdrawElem(ks) = KdrawStore(Nstore, ks)
            Next
            KmouseDrag = 0
            KindRot = 0
            ' A view reached by a zoom drag is rebuilt with axis recomputation and the 30
            ' rotation; other views keep the present geometry.
            If kmd > 0 Then
                InitFlag = 0
                ZRotate = 30
            Else
                InitFlag = 2
                ZRotate = 0
            End If
            KparamChange = 1
            Call InitDrawExe()
            Kbackward = 0
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) Handles Button7.Click
        '   画面サイズを低解像度の型枠サイズに限定する
        If Kscreen = 0 Then
            ' The mode is toggled first, so the size below follows the new value of Kscreen.
            Kscreen = 1
        Else
            Kscreen = 0
        End If
        Call OptFileOut()
        If Kscreen = 0 Then
            ' In the full-screen mode the box fills the client area minus 248 by 152 pixels; the
            ' other mode fixes the form at 864×643 and the box at 600×450.
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size((Me.ClientSize.Width - 248), Me.ClientSize.Height - 152)
        Else
            Me.SetDesktopBounds(0, 0, 864, 643)
            PictureBox1.Size = New Size(600, 450)
        End If
        ' The bitmap is reallocated to the new box size, and DrawAreaSet runs before it so the
        ' margins match the new size. KindRot 1 keeps this redraw out of the history.
        InitFlag = 2
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        ZRotate = 0
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles Button8.Click
        '  回転面をホームポジション（初期方位）に戻す
        ZRotate = 30         '   Ｚ軸回り回転角
        ' InitFlag 0 with no drag re-centres the model and rebuilds the rotation from ZRotate 30.
        ' KindRot 1 keeps this redraw out of the history.
        InitFlag = 0
        KmouseDrag = 0  '  マウスドラッグ選択のオフ
        KindRot = 1
        KparamChange = 1
        Call InitDrawExe()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles Button9.Click
        Dim PlaneCutcalc As New E3DPlaneCut
        PlaneCutcalc.Show()
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) _
                Handles PictureBox1.MouseDown
        Dim ke, ks As Integer
        Dim xb, yb As Single

        Select Case e.Button
            Case MouseButtons.Left
                ' With Shift held, the press starts a rotation drag: both corners start at the
                ' press point and Xmouse(1) stays there while MouseMove updates the end.
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 And e.X < (PictureBox1.Width) And e.Y < (PictureBox1.Height) Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                Else
                    If e.X > 0 And e.Y > 0 And e.X < (PictureBox1.Width) And e.Y < (PictureBox1.Height) Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        ' A click without a drag leaves both corners here.
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                        ' Flag 1 marks a press with no frame yet drawn. MouseMove sets 2 once it
                        ' has drawn one, so the first move has nothing to erase.
                        KmouseDrag = 1        ' マウスドラッグのフラグ
                    End If
                End If
            Case MouseButtons.Middle
                ' Presses on the box border or outside it are ignored, because the test excludes 0
                ' and the full width and height.
                If e.X > 0 And e.Y > 0 And e.X < (PictureBox1.Width) And e.Y < (PictureBox1.Height) Then
                    Xm0 = e.X : Ym0 = e.Y
                    ' A release before the preview moves pans by nothing.
                    Xm1 = Xm0 : Ym1 = Ym0
                End If
            Case MouseButtons.Right  '  右クリックによりマウスに一番近い要素の面番号表示
                ' Turns the click from displayed (zoomed and panned) coordinates into bitmap
                ' coordinates. With Xmove 20 and DrawRatio 2, a click at x 120 maps to 50.
                xb = (e.X - Xmove) / DrawRatio
                yb = (e.Y - Ymove) / DrawRatio
                Call MouseElemSearch(ke, ks, xb, yb)

                ' A hit stores the face in KmouseElem/KmouseSurf, and ReDrawExe then labels it
                ' through SurfaceDrawC2. If CheckBox6 is checked, a further form is opened as
                ' well.
                If ke Then    '   要素番号が検出された場合
                    KmouseElem = ke : KmouseSurf = ks
                    Nstore = Nstore + 1
                    Call ReDrawExe()
                    If CheckBox6.Checked Then
                        Dim MatODcalc As New ElMa3DDraw1
                        MatODcalc.Show()
                    End If
                End If
        End Select
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                    Handles PictureBox1.MouseEnter
        PictureBox1.Select()
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, _
                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                  Handles PictureBox1.MouseMove
        Dim work, xdis As Integer
        Dim xm, ym As Single

        If e.Button = MouseButtons.Left Then
            If KeyShift > 0 Then
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < (PictureBox1.Width) And e.Y < (PictureBox1.Height) Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                End If
            Else
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < (PictureBox1.Width) And e.Y < (PictureBox1.Height) Then
                        ' When a frame is already on screen, redrawing it erases it before the new
                        ' one is drawn.
                        If KmouseDrag > 1 Then
                            Call DrawFocusRect2()
                            KmouseDrag = 1
                        End If
                        ' The frame runs from the press point, kept in Xmb and Ymb, to here. The
                        ' swaps below keep Xmouse(1) at the smaller value on each axis.
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = e.X : Ymouse(2) = e.Y
                        '           始点、終点の大きさの逆転を修正
                        If Xmouse(1) > Xmouse(2) Then
                            work = Xmouse(1)
                            Xmouse(1) = Xmouse(2)
                            Xmouse(2) = work
                        End If
                        If Ymouse(1) > Ymouse(2) Then
                            work = Ymouse(1)
                            Ymouse(1) = Ymouse(2)
                            Ymouse(2) = work
                        End If
                        '           枠描画の始点、終点
                        XYfocus.X = Xmouse(1) : XYfocus.Y = Ymouse(1)
                        XYfocus.Width = Xmouse(2) - Xmouse(1)
                        XYfocus.Height = Ymouse(2) - Ymouse(1)
                        Call DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            End If

        ElseIf e.Button = MouseButtons.Middle Then   '   中ボタンドラッグによる画面の移動
            ' The preview moves only after the pointer is more than 5 pixels from both the press
            ' point and the last preview point, which limits repaints. Xmove/Ymove are updated
            ' only in MouseUp.
            xdis = 5
            If Math.Abs(e.X - Xm0) > xdis Or Math.Abs(e.Y - Ym0) > xdis Then
                If Math.Abs(e.X - Xm1) > xdis Or Math.Abs(e.Y - Ym1) > xdis Then
                    If e.X > 0 And e.Y > 0 And e.X < (PictureBox1.Width) And e.Y < (PictureBox1.Height) Then
                        Xm1 = e.X : Ym1 = e.Y
                        ' For example, with Xmove 10, a press at x 100 and the pointer at x 130,
                        ' the image is previewed at x 40.
                        xm = Xmove + Xm1 - Xm0 : ym = Ymove + Ym1 - Ym0
                        Dim graph As Graphics
                        Dim pwidth, pheight As Integer
                        graph = PictureBox1.CreateGraphics()
                        pwidth = CInt(DrawRatio * PicImage.Width)
                        pheight = CInt(DrawRatio * PicImage.Height)
                        graph.Clear(Color.White)
                        graph.DrawImage(PicImage, xm, ym, pwidth, pheight)
                        graph.Dispose()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, _
                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                  Handles PictureBox1.MouseUp
        Dim posi, northe, northw, southw, kline As Integer
        Dim xdrag, ydrag As Integer
        Dim xctl1, xctr1, xctl2, yctl, yctr, _
                            xdrar1, zrot, jdraw As Single
        Dim area(4, 4) As Single
        Dim gr As Graphics

        gr = PictureBox1.CreateGraphics()

        If e.Button = MouseButtons.Left Then
            If KeyShift > 0 Then
                ' Rotation redraws use KindRot 1, which calls OuterReset and stores no history,
                ' and InitFlag 2, which keeps the centre.
                KindRot = 1           '   回転フラグのON
                InitFlag = 2
                '       回転角の計算
                xdrag = Xmouse(2) - Xmouse(1) : ydrag = Ymouse(2) - Ymouse(1)
                ' Drags of 50 pixels or less on both axes are ignored and leave the view
                ' unchanged.
                If Math.Abs(xdrag) > 50 Or Math.Abs(ydrag) > 50 Then
                    xctl1 = 0.2 * PictureBox1.Width : xctr1 = 0.8 * PictureBox1.Width
                    yctl = 0.2 * PictureBox1.Height : yctr = 0.8 * PictureBox1.Height
                    ' The drag region picks the axis. A drag wholly inside the top or bottom 20%
                    ' of the box rotates by 3 per 50 pixels of horizontal travel (100 px gives 6)
                    ' through the third TmatrixCalD argument. A drag inside the left or right 20%
                    ' uses the vertical travel in the first argument.
                    If Ymouse(1) < yctl And Ymouse(2) < yctl Or _
                             Ymouse(1) > yctr And Ymouse(2) > yctr Then
                        zrot = 3 * xdrag / 50 : Call TmatrixCalD(0, 0, zrot, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    ElseIf Xmouse(1) < xctl1 And Xmouse(2) < xctl1 Or _
                                Xmouse(1) > xctr1 And Xmouse(2) > xctr1 Then
                        xdrar1 = 3 * ydrag / 50 : Call TmatrixCalD(xdrar1, 0, 0, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    Else
                        ' Otherwise the quadrant of the drag midpoint is chosen by comparing
                        ' corner sums with the box size: upper right 1, upper left 2, lower left
                        ' 3, lower right 4.
                        xctl2 = Xmouse(1) + Xmouse(2)
                        If Ymouse(1) + Ymouse(2) < PictureBox1.Height Then
                            If xctl2 < PictureBox1.Width Then
                                posi = 2
                            Else
                                posi = 1
                            End If
                        Else
                            If xctl2 < PictureBox1.Width Then
                                posi = 3
                            Else
                                posi = 4
                            End If
                        End If
                        Call RotateCalc(posi, jdraw)
                        If posi > 0 Then '   視線周りの回転
                            ' EyeAngle is the elevation of the eye in degrees,
                            ' atan(Eyeh/Rlenmodel); with Eyeh equal to Rlenmodel it is 45. The
                            ' TmatrixCalE, TmatrixCalD and TmatMulti calls then combine a tilt of
                            ' 90−EyeAngle, the jdraw rotation and the opposite tilt before the
                            ' nodes are transformed.
                            EyeAngle = Math.Atan(Eyeh / Rlenmodel) * 180 / 3.141593F
                            Call TmatrixCalE(90 - EyeAngle, 0, 0, TransMat)
                            Call TmatrixCalD(0, 0, jdraw, area)
                            Call TmatMulti(TransMat, area)
                            Call TmatrixCalE(EyeAngle - 90, 0, 0, TransMat)
                            Call TmatMulti(area, TransMat)
                            Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        End If
                    End If
                    ' Value 2 makes DrawExecute redo the projection but keep the eye height.
                    KparamChange = 2
                    Call InitDrawExe()
                    ' Moving the start to the end makes the next drag measure from here.
                    Xmouse(1) = Xmouse(2) : Ymouse(1) = Ymouse(2)
                End If
            Else
                kline = 0               '  図面拡大の中止フラグの解除
                KindRot = 0           '   回転フラグのOFF
                Call DrawFocusRect(gr)
                xctl1 = Xmouse(1) : yctl = Ymouse(1)
                xctr1 = Xmouse(2) : yctr = Ymouse(2)
                ' The frame corners are changed from displayed coordinates to bitmap coordinates,
                ' in the same way as the right-click position, before MouseCalc uses them.
                Xmouse(1) = (xctl1 - Xmove) / DrawRatio
                Ymouse(1) = (yctl - Ymove) / DrawRatio
                Xmouse(2) = (xctr1 - Xmove) / DrawRatio
                Ymouse(2) = (yctr - Ymove) / DrawRatio

                '   マウス選択モデルに関する視認座標の修正
                Call MouseCalc()

                '   視線外部要素の除去
                northe = KE1 : southw = KE2
                ' With Ctrl held, the current flags are copied to KdrawElemOld and KDrawDatMod is
                ' set before another form opens. The Activated handler redraws when it sees
                ' KDrawDatMod.
                If KeyCtrl > 0 Then
                    For northw = northe To southw
                        KdrawElemOld(northw) = KdrawElem(northw)
                    Next
                    KDrawDatMod = 1
                    Dim ODCal As New ElMa3DDraw1
                    ODCal.Show()
                    KeyCtrl = 0
                Else
                    posi = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")
                    If posi = MsgBoxResult.Yes Then
                        ' The flags are saved first so that, if ElemSearch finds no element in the
                        ' frame (KE1 < 1), the message is shown and the range and flags are put
                        ' back.
                        Dim kdrawPrev(Nelem) As Integer
                        For northw = northe To southw
                            kdrawPrev(northw) = KdrawElem(northw)
                        Next
                        Call ElemSearch(KE1, KE2)
                        If KE1 < 1 Then
                            MsgBox("拡大する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                            KE1 = northe : KE2 = southw
                            For northw = northe To southw
                                KdrawElem(northw) = kdrawPrev(northw)
                            Next
                        Else
                            kline = 1
                        End If
                    End If
                    If kline = 0 Then
                        '       マウスドラッグの解除
                        Call ReDrawExe()
                    Else
                        ' A successful zoom starts a new history slot. KmouseDrag 1 with InitFlag
                        ' 0 makes DrawExecute recompute the axes for the chosen elements without
                        ' re-centring the model.
                        Nstore = Nstore + 1
                        KmouseDrag = 1
                        InitFlag = 0
                        KparamChange = 1
                        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                        Call InitDrawExe()
                    End If
                    ' The drag state is cleared after the redraw because DrawExecute reads
                    ' KmouseDrag both for centring and for the history.
                    KmouseDrag = 0
                End If
            End If
        ElseIf e.Button = MouseButtons.Middle Then   '   中ボタンドラッグによる画面の移動
            KindRot = 0           '   回転フラグのOFF解除（マウス移動で立体面を表示しない）
            ' The preview offset is made permanent here. With no preview move, Xm1 equals Xm0 and
            ' nothing changes.
            Xmove = Xmove + Xm1 - Xm0
            Ymove = Ymove + Ym1 - Ym0
        End If
        gr.Dispose()
    End Sub

    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, _
                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                  Handles PictureBox1.MouseWheel
        Dim pwidth, pheight, xm, ym As Integer
        Dim ratio As Single
        Dim graph As Graphics
        ' Zooms about the pointer: xm is the pointer's offset from the image origin, and the new
        ' origin keeps the same bitmap point under the pointer. With Xmove 0, the pointer at x 100
        ' and a 1.1 step, Xmove becomes 100 − 110 = −10.
        If e.Delta Then
            xm = e.X - Xmove : ym = e.Y - Ymove
            graph = PictureBox1.CreateGraphics()
            If e.Delta > 0 Then
                ratio = 1.1
            Else
                ratio = 0.9
            End If
            ' Each notch scales by 1.1 or 0.9, so in then out gives 0.99, not exactly 1.
            DrawRatio = ratio * DrawRatio
            Xmove = e.X - ratio * xm : Ymove = e.Y - ratio * ym
            pwidth = CInt(DrawRatio * PicImage.Width)
            pheight = CInt(DrawRatio * PicImage.Height)
            graph.Clear(Color.White)
            graph.DrawImage(PicImage, Xmove, Ymove, pwidth, pheight)
            graph.Dispose()
        End If
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, _
            ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
            Handles PrintDocument1.PrintPage
        Dim gr As Graphics = e.Graphics
        Dim amsg As String
        Dim frm1 As Font = New Font("ＭＳ ゴシック", 12)
        Dim frm2 As Font = New Font("ＭＳ ゴシック", 10)
        Dim frb As Brush = New SolidBrush(Color.Black)

        ' The page shows the title, the distance and height factors, and the current bitmap scaled
        ' into a 600×450 area at (20, 80).
        gr.DrawString(Title, frm1, frb, 20, 20)
        amsg = "    視点とモデルの距離倍率＝"
        amsg = amsg & Str(DistFactor)
        gr.DrawString(amsg, frm2, frb, 20, 40)
        amsg = "    視点の高さ倍率＝"
        amsg = amsg & Str(HFactor)
        gr.DrawString(amsg, frm2, frb, 20, 60)
        gr.DrawImage(PictureBox1.Image, 20, 80, 600, 450)

        gr.Dispose()
    End Sub

    Private Sub ElMa3DDraw_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' A nonzero KE3DCut(1) forces a full rebuild with re-centring and the 30 rotation, and is
        ' then cleared. Without it, the form redraws on activation only if a face selection or the
        ' draw data changed.
        If KE3DCut(1) = 0 Then
            If KmouseDchange = 0 And KDrawDatMod = 0 Then Exit Sub
            InitFlag = 2
            ZRotate = 0
            KDrawDatMod = 0
        Else
            InitFlag = 0
            ZRotate = 30
            KparamChange = 1
            KE3DCut(1) = 0
        End If
        ' Every redraw on activation opens a new history slot.
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()
    End Sub

    Private Sub ElMa3DDraw_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shift and Ctrl are kept as flags because the mouse handlers read them rather than the
        ' event modifiers.
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then KeyShift = 1
        If (e.Modifiers And Keys.Control) = Keys.Control Then KeyCtrl = 1
    End Sub

    Private Sub ElMa3DDraw_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape clears the right-click selection.
        If AscW(e.KeyChar) = Keys.Escape And KmouseElem > 0 Then
            KmouseElem = 0
            Call ReDrawExe()
        End If
    End Sub

    Private Sub ElMa3DDraw_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Releasing any key clears both flags, so the mouse modes are read only while a modifier
        ' is still held.
        KeyShift = 0
        KeyCtrl = 0
    End Sub

    ''' <summary>
    ''' Allocates the shared mouse and per-node and per-face arrays, sizes the form, and fills the
    ''' controls from the settings. It then sets the flags for a first full draw with axis
    ''' recomputation, re-centring, marker rebuild and a 30 rotation about Z.
    ''' </summary>
    Private Sub ElMa3DDraw_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '   Xmouse(),Ymouse() = マウスの位置
        ReDim Xmouse(2), Ymouse(2), KAppPoint(Npoint), KAppSide(Nelem, 6), _
                                KdrawElemOld(Nelem)
        '  強制境界条件設定解除に係る節点と面の設定
        Call OutSideCheck()

        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size((Me.ClientSize.Width - 248), Me.ClientSize.Height - 152)
        Else
            Me.SetDesktopBounds(0, 0, 864, 643)
            PictureBox1.Size = New Size(600, 450)
        End If

        '  ラベルの設定
        Label1.Text = Title

        '  座標軸線の倍率と視角の選定
        If DistFactor = 0 Then
            ' A zero DistFactor is taken to mean no settings exist yet, and the standard values 3
            ' and 2 are used.
            DistFactor = 3 : HFactor = 2
        End If

        KdispElem = 0

        '  ライン選択用ボタン等の選定
        Call ParamDisp()

        ' Nine history rows (0 to 8), and the first view is recorded into slot 0.
        ReDim KdrawStore(8, Nelem)          '   描画要素を記憶する配列
        Nstore = 0

        '  モデルデータの設定
        KmouseDchange = 1     '   マウスによる面或いは要素の選択用のフラグ
        KmouseElem = 0      '   マウス選択された要素
        KmouseSurf = 0      '   マウス選択された面
        KmouseDrag = 0      '   マウスドラッグのフラグ解除
        InitFlag = 0          '   描画イニシャライズフラグを戻す

        KparamChange = 1    '   パラメータ変更フラグをセット
        KindRot = 0          '   回転フラグの解除

        '  描画エリアの設定
        '   ZRotate ＝回転角
        ZRotate = 30         '   Ｚ軸回り回転角
        Call DrawAreaSet()   '   描画エリアの設定
        ' The bitmap is created only after the box has its final size, and DrawAreaSet is also run
        ' before it, so the drawing area matches the bitmap.
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    Private Sub ElMa3DDraw_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Ignored before the first draw. The form is kept at least 864×643, and the box follows
        ' the client size minus 248 by 152.
        If InitFlag > 0 Then
            If Me.Width < 864 Then Me.Width = 864
            If Me.Height < 643 Then Me.Height = 643
            PictureBox1.Size = New Size((Me.ClientSize.Width - 248), Me.ClientSize.Height - 152)
            InitFlag = 2
            KparamChange = 1    '   パラメータ変更フラグをセット
            ' The old bitmap is disposed only after the box points at the new one.
            Dim picOld As Bitmap = PicImage
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            picOld.Dispose()
            Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
            Call DrawAreaSet()
            gr.Clear(Color.White)
            Call DrawExecute(gr)
            ' The redraw is done directly instead of through InitDrawExe, but it resets zoom and
            ' pan in the same way and leaves KindRot as it was.
            DrawRatio = 1
            Xmove = 0 : Ymove = 0
            gr.Dispose()
        End If

    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim MouseShiftca As New MouseShift
        MouseShiftca.Show()
    End Sub

#End Region

End Class
