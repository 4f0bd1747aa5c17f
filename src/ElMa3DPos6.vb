' Reads one three-component vector per node from an analysis result file and draws it as an arrow
' from each node to a displaced copy of that node, over a perspective view of the element mesh.
' Every redraw goes through DrawExecute: it reads the text boxes, applies the material filter, and
' depending on the form-level flags InitFlag, KparamChange, KindRot and KmouseDrag rebuilds the
' model, reprojects it, or just repaints. SurfaceDraw2 then walks the faces and calls DispDraw for
' the arrows. Mouse handlers rotate, zoom to a frame, pan and pick a node. Each stored view goes
' into a nine-slot history that Button6 steps back through.
Option Explicit On

Public Class ElMa3DPos6
    '３次元電磁界解析のベクトル量表示
    Dim PicImage As Bitmap
    Dim LabBuf As String
    ''' <summary>
    ''' InitFlag 0 makes DrawExecute recentre and rebuild the model and arrow tips; 2 reuses them.
    ''' Kbackward is -1 only while Button6 redraws, which stops that redraw from storing a view.
    ''' </summary>
    Dim InitFlag, Kbackward As Integer
    Dim KeyShift, KindRot As Integer
    ''' <summary>
    ''' 0 means no frame drag; 1 means a left press started one, or a zoom-to-frame redraw is in
    ''' progress; 2 means a reversible frame is currently drawn on screen and must be XOR-erased
    ''' before the next one.
    ''' </summary>
    Dim KmouseDrag As Integer
    ''' <summary>
    ''' 0 skips projection in DrawExecute; 1 reprojects and recomputes eye height from HFactor; 2,
    ''' set after a rotation, reprojects but keeps the current eye height.
    ''' </summary>
    Dim KparamChange As Integer
    ''' <summary>
    ''' Nstore is the history slot the next stored view is written to. Callers raise it before a
    ''' redraw, and DrawExecute clamps it to 8.
    ''' </summary>
    Dim LineWidth, Nstore As Integer
    Dim Carrow, Cvector As Single
    ''' <summary>
    ''' DispmagStd keeps the first scale computed, so later redraws size arrows against it and not
    ''' against the currently visible maximum. DrawRatio is the on-screen zoom factor applied to
    ''' PicImage.
    ''' </summary>
    Dim DispmagStd, DispRatio, DrawRatio As Single
    ''' <summary>
    ''' Xm0/Ym0 is the middle-button press point and Xm1/Ym1 the last previewed pan point; Xmb/Ymb
    ''' is the last accepted left-button position.
    ''' </summary>
    Dim Xm0, Ym0, Xm1, Ym1, Xmb, Ymb As Single
    ''' <summary>
    ''' Offset at which PicImage is drawn in the picture box. Mouse picks and frame zoom subtract it
    ''' and divide by DrawRatio to get back to bitmap pixels.
    ''' </summary>
    Dim Xmove, Ymove As Single
    Dim XYfocus As Rectangle
    ''' <summary>
    ''' The history arrays below have nine slots, 0 to 8, all indexed by Nstore. KdrawStore is sized
    ''' (8, Nelem) in Load.
    ''' </summary>
    Dim KcomStore(8) As Integer '更新前の共通辺指定コード
    Dim KdrawStore(,) As Integer '更新前の要素描画種別一覧
    Dim KE1Store(8) As Integer '更新前の作図材料番号下限
    Dim KE2Store(8) As Integer '更新前の作図材料指定番号上限
    Dim KMatStore(8) As Integer '更新前の作画対象材料番号
    Dim KMDragStore(8) As Integer '更新前のマウスドラッグコード
    Dim KrearStore(8) As Integer '更新前の裏面処理コード
    Dim LineWStore(8) As Integer '更新前のべクトル線幅
    Dim CarrStore(8) As Single '更新前のべクトル矢印長さ
    Dim DispFStore(8) As Single '更新前の表示倍率
    Dim DistFStore(8) As Single '更新前の距離比
    Dim HFactStore(8) As Single '更新前の高さ比
    ''' <summary>
    ''' Arrow-tip positions per node, 1-based like the node arrays: model space, then view space,
    ''' then screen space. They follow the same transforms as the node positions so that each tip
    ''' stays attached to its node.
    ''' </summary>
    Dim Xmodel2(), Ymodel2(), Zmodel2() As Single
    Dim Xscreen2(), Yscreen2() As Single
    Dim Xview2(), Yview2(), Zview2() As Single

    ''' <summary>
    ''' Reads one vector per node from file fxx into Tu, three slots per node: node j fills 3j-2,
    ''' 3j-1 and 3j. The header searched for depends on KindField and Kvalue.
    ''' </summary>
    Private Sub CfileInput1U(ByVal fxx As String)
        Dim Buffer As String
        Dim LabStart As String
        Dim DataArray() As String
        Dim j, n As Integer
        Dim fr As New IO.StreamReader(fxx)
        If KindField < 2 Then
            LabStart = "＊＊ 節点の計算出力 ＊＊"
        Else
            If Kvalue = 1 Then
                LabStart = "出力１"
            Else
                LabStart = "出力２"
            End If
        End If
        '2.解析結果の節点値 データの先頭を検索する
        Do
            Buffer = fr.ReadLine()
        Loop Until Buffer Is Nothing OrElse Buffer = LabStart
        ' A file that ends before the header is reported, and no vector is read.
        If Buffer Is Nothing Then
            fr.Close()
            MsgBox("解析結果ファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End If
        ' Skips the single line after the header; node rows start on the line after it.
        Buffer = fr.ReadLine()
        '3.解析結果の節点値 読み込む
        If KindField < 2 Then
            For j = 1 To Npoint
                n = 3 * j - 2
                Buffer = fr.ReadLine()
                DataArray = Buffer.Split(","c) 'データをコンマで分離
                Tu(n) = CSng(DataArray(2))
                Tu(n + 1) = CSng(DataArray(3))
                Tu(n + 2) = CSng(DataArray(4))
            Next j
        Else
            For j = 1 To Npoint
                n = 3 * j - 2
                Buffer = fr.ReadLine()
                DataArray = Buffer.Split(","c) 'データをコンマで分離
                Tu(n) = CSng(DataArray(1))
                Tu(n + 1) = CSng(DataArray(2))
                Tu(n + 2) = CSng(DataArray(3))
            Next j
        End If
        fr.Close() 'ファイルを閉じる
    End Sub


    ''' <summary>
    ''' Maps the tip points into view space: view Y is model Z, view Z is model Y, and depth is
    ''' pushed out by Rlenmodel so the model sits in front of the eye.
    ''' </summary>
    Private Sub CoordiChange2(ByVal Rlenmodel As Single)
        Dim j As Integer
        For j = 1 To Npoint
            Xview2(j) = Xmodel2(j)
            Yview2(j) = Zmodel2(j)
            Zview2(j) = Ymodel2(j) + Rlenmodel
        Next j
    End Sub

    ''' <summary>
    ''' Draws one arrow per surface point of the current face, from the node's screen position to
    ''' its tip's screen position, using the points in KsurfPoint. mside is set only for KindElem 0;
    ''' otherwise it stays 0 and no arrow is drawn.
    ''' </summary>
    Private Sub DispDraw(ByVal gr As Graphics)
        Dim i, j, k, mside As Integer
        Dim rx1, ry1, rx2, ry2, rx3, ry3, dx12, dy12 As Single
        Dim rvec, rarr, rtan1, PI6 As Single
        Dim pn As New Pen(Color.Blue) 'ペンの色

        '１ベクトル描画
        If KindElem = 0 Then
            mside = 8
        End If
        ' The two barbs are turned ±2.618 rad from the shaft direction, so they point back toward
        ' the node.
        PI6 = 2.618
        pn.Width = LineWidth
        For j = 1 To mside
            i = KsurfPoint(j)
            rx1 = Xscreen(i)
            ry1 = Yscreen(i)
            XYCalc(rx1, ry1)
            rx2 = Xscreen2(i)
            ry2 = Yscreen2(i)
            XYCalc(rx2, ry2)
            gr.DrawLine(pn, rx1, ry1, rx2, ry2)
            dx12 = rx2 - rx1
            dy12 = ry2 - ry1
            ' Atan alone covers only -π/2 to π/2, so π is added when the shaft points left. For
            ' example, dx=-3 and dy=4 give atan(-4/3) = -0.927, plus 3.1416 = 2.214 rad. A
            ' vertical shaft is handled without dividing by zero.
            If dx12 <> 0 Then
                If dx12 > 0 Then
                    rtan1 = Math.Atan(dy12 / dx12)
                Else
                    rtan1 = 3.141593F + Math.Atan(dy12 / dx12)
                End If
            Else
                If dy12 >= 0 Then
                    rtan1 = 1.570796
                Else
                    rtan1 = -1.570796
                End If
            End If
            ' Barb length is 0.3 × Carrow × shaft length in pixels; a 100 px shaft with Carrow 1
            ' gets 30 px barbs. A zero-length shaft draws zero-length barbs.
            rvec = CSng(Math.Sqrt(dx12 * dx12 + dy12 * dy12)) * 0.3 * Carrow
            For k = 1 To 2
                If k = 1 Then
                    rarr = rtan1 + PI6
                Else
                    rarr = rtan1 - PI6
                End If
                rx3 = rx2 + rvec * Math.Cos(rarr)
                ry3 = ry2 + rvec * Math.Sin(rarr)
                gr.DrawLine(pn, rx2, ry2, rx3, ry3)
            Next k
        Next j
        pn.Dispose()

    End Sub

    ''' <summary>
    ''' Finds the largest vector magnitude over the 20 points of each drawn element in k1..k2 and
    ''' returns it in deltamax. dispmag scales that vector to dratio times the bounding-box
    ''' diagonal. AxisMin and AxisMax must already be set, which AxisCheck does just before this in
    ''' DrawExecute.
    ''' </summary>
    Private Sub DispScale(ByVal k1 As Integer, ByVal k2 As Integer, ByRef deltamax As Single, ByVal dratio As Single, ByRef dispmag As Single)
        Dim i, j, k, m, n, mside As Integer
        Dim distL, rlen As Single

        If KindElem = 0 Then
            mside = 20
        End If
        '１ベクトル最大値検索
        deltamax = 0
        ' Squared magnitudes are compared and the square root is taken once at the end. Nodes
        ' shared by several elements are simply visited again.
        For n = k1 To k2
            If KdrawElem(n) > 0 Then
                For k = 1 To mside
                    j = NNelem(n, k)
                    i = 3 * (j - 1)
                    distL = 0
                    For m = 1 To 3
                        distL = distL + Tu(i + m) ^ 2
                    Next m
                    If distL > deltamax Then
                        deltamax = distL
                    End If
                Next k
            End If
        Next n
        ' Example: diagonal 10, maximum 2 and dratio ≈ 0.0519 give dispmag = 0.0519 × 10 / 2 ≈
        ' 0.26, so the largest arrow is about 5% of the diagonal long. With no drawn element, or
        ' all-zero vectors, dispmag falls back to 1.
        If deltamax > 0 Then
            '２ベクトル表示倍率計算 対角軸長さ
            deltamax = Math.Sqrt(deltamax)
            rlen = 0
            For m = 1 To 3
                rlen = rlen + (AxisMax(m) - AxisMin(m)) ^ 2
            Next m
            rlen = Math.Sqrt(rlen)
            dispmag = dratio / (deltamax / rlen)
        Else
            dispmag = 1
        End If
    End Sub

    ''' <summary>
    ''' Keeps a 40 px margin on every side of the picture box. Must run before DrawExecute after any
    ''' size change, since scaling uses Xupper and Yupper.
    ''' </summary>
    Private Sub DrawAreaSet()
        Xlower = 40
        Xupper = PictureBox1.Width - 40
        Ylower = 40
        Yupper = PictureBox1.Height - 40
    End Sub

    ''' <summary>
    ''' Draws one complete frame into gr. The stages that run depend on the flags: InitFlag 0
    ''' rebuilds the model and tips, KparamChange &gt; 0 reprojects and sorts, and drawing and the
    ''' history store always get their turn.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)
        Dim labbf0, labbf1 As String
        Dim labbf2 As String = ""
        Dim k, j, k2, Kdisp As Integer
        Dim xscale, yscale As Single
        Dim Dpix As Single = gr.DpiX
        Dim Dpiy As Single = gr.DpiY
        Dim Rlenchk, EyeL, HFactor2 As Single
        Dim Xdis, Ydis As Single
        Xdis = Xupper - Xlower
        Ydis = Yupper - Ylower

        ' ParamInp can itself set KparamChange, and reset InitFlag to 0, when the text boxes
        ' differ from the current values, so it must run before the flags are tested below.
        Call ParamInp()
        ' A positive KdispMat hides every element of other materials; a negative one hides only
        ' that material. Nothing here sets KdrawElem back to 1; Button3 and the undo do that.
        If Nmat > 1 And KdispMat <> 0 Then
            If KdispMat > 0 Then
                For k = 1 To Nelem
                    If NumMat(k) <> KdispMat Then
                        KdrawElem(k) = 0
                    End If
                Next k
            Else
                Kdisp = -KdispMat
                For k = 1 To Nelem
                    If NumMat(k) = Kdisp Then
                        KdrawElem(k) = 0
                    End If
                Next k
            End If
        End If
        If InitFlag = 0 Then
            Call AxisCheck(KE1, KE2, Rlenchk)
            If Rlenmax = 0 Then
                Rlenmax = Rlenchk
            End If
            ' Recentring is skipped for a zoom-to-frame redraw (KmouseDrag 1), which keeps the
            ' model at its current position and orientation.
            If KmouseDrag = 0 Then
                For j = 1 To 3
                    CenterPos(j) = 0.5 * (AxisMin(j) + AxisMax(j))
                Next j
                For k = 1 To Npoint
                    Xmodel(k) = Xdata(k) - CenterPos(1)
                    Ymodel(k) = Ydata(k) - CenterPos(2)
                    Zmodel(k) = Zdata(k) - CenterPos(3)
                Next k
            End If
            '座標範囲の表示
            labbf0 = "X座標 " & Str(AxisMin(1)) & "～" & Str(AxisMax(1))
            labbf0 = labbf0 + "    Y座標 " & Str(AxisMin(2)) & "～" & Str(AxisMax(2))
            labbf0 = labbf0 + "    Z座標 " & Str(AxisMin(3)) & "～" & Str(AxisMax(3))
            Label12.Text = labbf0
            ' xscale returns the largest magnitude, shown in the label; yscale returns the display
            ' scale.
            Call DispScale(KE1, KE2, xscale, DispRatio, yscale)
            Select Case KindField
                Case 0
                    labbf2 = "電束密度ベクトル図"
                Case 1
                    labbf2 = "磁束密度ベクトル図"
                Case 2
                    If Kvalue = 1 Then
                        labbf2 = "Ａのベクトル図"
                    Else
                        labbf2 = "磁束密度ベクトル図"
                    End If
            End Select
            labbf1 = "作画範囲の最大値＝"
            labbf2 = labbf2 & "      " & labbf1 & Str(xscale)
            LabBuf = labbf2
            Label1.Text = Title + vbCrLf + LabBuf
            If DispmagStd = 0 Then
                DispmagStd = yscale
            End If
            ' Each tip is its node plus DispmagStd × Cvector × the node vector. Nodes and tips
            ' then get the same ZRotate transform, so arrows keep their direction relative to the
            ' mesh.
            If KmouseDrag = 0 Then
                HFactor2 = DispmagStd * Cvector
                For k = 1 To Npoint
                    j = 3 * (k - 1)
                    Xmodel2(k) = Xmodel(k) + HFactor2 * Tu(j + 1)
                    Ymodel2(k) = Ymodel(k) + HFactor2 * Tu(j + 2)
                    Zmodel2(k) = Zmodel(k) + HFactor2 * Tu(j + 3)
                Next k
                Eyeh = Rlenmax * HFactor

                Call TmatrixCalD(0, 0, ZRotate, TransMat)
                Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)

                Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
            End If
        End If

        ' Projection stage: view coordinates, perspective to screen for nodes and tips, then
        ' screen scaling from the projected extents. The eye distance 0.8 × Rlenmax is passed for
        ' both point sets.
        If KparamChange > 0 Then
            If KparamChange = 1 Then
                Eyeh = Rlenmax * HFactor
            End If
            Rlenmodel = Rlenmax * DistFactor
            Call CoordiChange(Rlenmodel)
            Call CoordiChange2(Rlenmodel)
            EyeL = 0.8 * Rlenmax
            Call PerspecCalc(KE1, KE2, EyeL, Xview, Yview, Zview, Xscreen, Yscreen)
            Call PerspecCalc(KE1, KE2, EyeL, Xview2, Yview2, Zview2, Xscreen2, Yscreen2)
            Call AxisCheck2(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            Call DrawScale(Dpix, Dpiy, Xdis, Ydis, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            ' A fresh KSelem is allocated for InnerCheck2 only on non-rotation redraws; rotations
            ' and resizes use OuterReset.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                Call InnerCheck2(KE1, KE2)
            Else
                Call OuterReset(KE1, KE2)
            End If
            ' Runs only under the same KrearTreat condition under which SurfaceDraw2 walks the
            ' KEorder/KSorder face list.
            If KrearTreat > 0 Then
                Call EyeCheck(KE1, KE2)
                Call SurfSort(KE1, KE2)
            End If
        End If

        Call SurfaceDraw2(gr, KE1, KE2) 'Ｄ，Ｂ，Ａのベクトル表示

        Application.DoEvents()
        If KmousePoint > 0 Then
            Call MousePointDisp(gr)
        End If
        ' History is stored only for plain redraws: not rotations, not Button6's own redraw, and
        ' not a redraw with a picked node shown.
        If KindRot = 0 And Kbackward = 0 And KmousePoint = 0 Then
            ' When the counter has passed slot 8, slots 1..8 shift down to 0..7 and the oldest
            ' view is dropped. The current view then goes into slot 8.
            If Nstore > 8 Then
                Nstore = 8
                For j = 1 To Nstore
                    k = j - 1
                    For k2 = 1 To Nelem
                        KdrawStore(k, k2) = KdrawStore(j, k2)
                    Next k2
                    KcomStore(k) = KcomStore(j)
                    KE1Store(k) = KE1Store(j)
                    KE2Store(k) = KE2Store(j)
                    KMatStore(k) = KMatStore(j)
                    KMDragStore(k) = KMDragStore(j)
                    KrearStore(k) = KrearStore(j)
                    CarrStore(k) = CarrStore(j)
                    DispFStore(k) = DispFStore(j)
                    LineWStore(k) = LineWStore(j)
                    DistFStore(k) = DistFStore(j)
                    HFactStore(k) = HFactStore(j)
                Next j
            End If
            ' Only the element range KE1..KE2 is copied into the slot; Button6 restores that same
            ' range.
            For k2 = KE1 To KE2
                KdrawStore(Nstore, k2) = KdrawElem(k2)
            Next k2
            KcomStore(Nstore) = KcomSide
            KE1Store(Nstore) = KE1
            KE2Store(Nstore) = KE2
            KMatStore(Nstore) = KdispMat
            KMDragStore(Nstore) = KmouseDrag
            KrearStore(Nstore) = KrearTreat
            CarrStore(Nstore) = Carrow
            DispFStore(Nstore) = Cvector
            LineWStore(Nstore) = LineWidth
            DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor
        End If

        ' Both flags are consumed here, so the next redraw reprojects or resets only if something
        ' sets them again.
        KparamChange = 0
        KindRot = 0
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Draws the selection frame between the two Xmouse/Ymouse corners in screen coordinates.
    ''' DrawReversibleFrame inverts pixels, so drawing the same rectangle twice erases it.
    ''' </summary>
    Private Sub DrawFocusRect2()
        Dim RectFocus As Rectangle
        Dim P1 As Point
        Dim P2 As Point
        If Xmouse(1) <= Xmouse(2) Then
            P1.X = CInt(Xmouse(1))
            P2.X = CInt(Xmouse(2))
        Else
            P1.X = CInt(Xmouse(2))
            P2.X = CInt(Xmouse(1))
        End If
        If Ymouse(1) <= Ymouse(2) Then
            P1.Y = CInt(Ymouse(1))
            P2.Y = CInt(Ymouse(2))
        Else
            P1.Y = CInt(Ymouse(2))
            P2.Y = CInt(Ymouse(1))
        End If
        P1 = PictureBox1.PointToScreen(P1)
        P2 = PictureBox1.PointToScreen(P2)
        RectFocus.X = P1.X
        RectFocus.Y = P1.Y
        RectFocus.Width = P2.X - P1.X
        RectFocus.Height = P2.Y - P1.Y
        Call ControlPaint.DrawReversibleFrame(RectFocus, Color.DarkGray, FrameStyle.Dashed)
    End Sub

    ''' <summary>
    ''' Renders a new frame into PicImage and resets zoom and pan to 1 and 0. InitFlag becomes 2 so
    ''' that later redraws reuse the built model.
    ''' </summary>
    Private Sub InitDrawExe()

        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        Call DrawExecute(gr)
        DrawRatio = 1
        InitFlag = 2
        Xmove = 0
        Ymove = 0
        gr.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Marks node KmousePoint with a circle of radius 8 and writes its vector magnitude and three
    ''' components next to it. The local Title array hides the form-level Title here.
    ''' </summary>
    Private Sub MousePointDisp(ByRef gr As Graphics)
        Dim labbf1 As String
        Dim j, k, kbf, it, k2 As Integer
        Dim r2, xcp, ycp, rtx, rty As Single
        Dim Title(3) As String
        Dim Disp(3) As Single
        Dim pn As New Pen(Color.Purple) 'ペンの色
        pn.Width = 3
        k2 = KmousePoint
        it = 3 * k2 - 2
        Disp(1) = Tu(it)
        Disp(2) = Tu(it + 1)
        Disp(3) = Tu(it + 2)
        xcp = Xscreen(k2)
        ycp = Yscreen(k2)
        Call XYCalc(xcp, ycp)
        rtx = 8
        r2 = 2 * rtx
        pn.DashStyle = Drawing2D.DashStyle.Solid
        gr.DrawEllipse(pn, xcp - rtx, ycp - rtx, r2, r2)
        pn.Dispose()
        xcp = xcp - rtx
        ' Near the right edge, the label is moved left by about 7 px per character. For example, a
        ' longest value of 10 characters puts it at Xupper − 91.
        If Xupper - xcp < 121 Then
            kbf = Len(Str(Disp(1)))
            For j = 2 To 3
                k = Len(Str(Disp(j)))
                If k > kbf Then
                    kbf = k
                End If
            Next j
            r2 = Xupper - 7 * (3 + kbf)
            If r2 < xcp Then
                xcp = r2
            End If
        End If
        ' rty becomes the screen Y of the drawing's centre. Points above it get the label 54 px
        ' above the circle, others 5 px below, and each side flips when it would leave the drawing
        ' area.
        r2 = 0.5 * (XaxisMax + XaxisMin)
        rty = 0.5 * (YaxisMax + YaxisMin)
        Call XYCalc(r2, rty)
        r2 = ycp
        If ycp < rty Then
            ycp = r2 - rtx - 54
            If ycp < 10 Then
                ycp = r2 + rtx + 5
            End If
        Else
            ycp = r2 + rtx + 5
            If Yupper < ycp + 50 Then
                ycp = r2 - rtx - 54
            End If
        End If
        r2 = Math.Sqrt(Disp(1) ^ 2 + Disp(2) ^ 2 + Disp(3) ^ 2)

        Select Case KindField
            Case 0
                Title(0) = "全Ｄ"
                Title(1) = "Ｄx "
                Title(2) = "Ｄy "
                Title(3) = "Ｄz "
            Case 1
                Title(0) = "全Ｂ"
                Title(1) = "Ｂx "
                Title(2) = "Ｂy "
                Title(3) = "Ｂz "
            Case 2
                If Kvalue = 1 Then
                    Title(0) = "全Ａ"
                    Title(1) = "Ａx "
                    Title(2) = "Ａy "
                    Title(3) = "Ａz "
                Else
                    Title(0) = "全Ｂ"
                    Title(1) = "Ｂx "
                    Title(2) = "Ｂy "
                    Title(3) = "Ｂz "
                End If
        End Select

        '全Ｄ、Ｄx、Ｄy、Ｄz
        labbf1 = Title(0) & Str(r2) & vbCrLf
        For j = 1 To 2
            labbf1 = labbf1 & Title(j) & Str(Disp(j)) & vbCrLf
        Next j
        labbf1 = labbf1 & Title(3) & Str(Disp(3))
        Call DrawNodeVar(gr, labbf1, xcp, ycp)
    End Sub

    ''' <summary>
    ''' Pushes the current parameters into the text boxes and radio buttons; ParamInp is the
    ''' reverse.
    ''' </summary>
    Private Sub ParamDisp()
        Call TextDispAll()
        If KrearTreat = 0 Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If
        If KcomSide = 0 Then
            RadioButton3.Checked = True
        Else
            RadioButton4.Checked = True
        End If

    End Sub

    Private Sub ParamInp()
        Call TextInputAll()
        If RadioButton1.Checked Then
            KrearTreat = 0
        Else
            KrearTreat = 1
        End If
        If RadioButton3.Checked Then
            KcomSide = 0
        Else
            KcomSide = 1
        End If

    End Sub

    ''' <summary>
    ''' Re-renders PicImage like InitDrawExe, but then paints it with the current DrawRatio, Xmove
    ''' and Ymove, so a node pick or an Escape keeps the user's zoom and pan.
    ''' </summary>
    Private Sub ReDrawExe()
        Dim w, h As Single
        Dim iw, ih As Integer
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        Call DrawExecute(gr)
        gr.Dispose()
        Dim gr1 As Graphics = PictureBox1.CreateGraphics()
        w = DrawRatio * PicImage.Width
        h = DrawRatio * PicImage.Height
        iw = CInt(w)
        ih = CInt(h)
        gr1.Clear(Color.White)
        gr1.DrawImage(PicImage, Xmove, Ymove, iw, ih)
        gr1.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Draws the faces of elements k1..k2 and calls DispDraw for each face. With rear treatment,
    ''' faces come in the KEorder/KSorder sequence; each is filled white before its arrows and edges
    ''' are drawn, so later faces cover earlier ones. Without it, every face of each visible element
    ''' is outlined with no fill.
    ''' </summary>
    Private Sub SurfaceDraw2(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer)
        Dim i, j, k, k1a, k2d, k2line, KL, mRside As Integer
        Dim ip, ks, kk As Integer
        Dim rx, ry, rxa, rya, rx1, ry1 As Single

        If KindElem = 0 Then
            mRside = 6
            k1a = 8
            k2line = 4
        End If

        If KrearTreat > 0 Then
            For KL = 1 To NSdraw
                k = KEorder(KL)
                k2d = KSorder(KL)
                If KindElem = 0 Then
                    Call SurfaceSet(k, k2d, KsurfPoint)
                End If
                For j = 1 To k1a
                    i = KsurfPoint(j)
                    rx = Xscreen(i)
                    ry = Yscreen(i)
                    XYCalc(rx, ry)
                    Xdraw(j) = rx
                    Ydraw(j) = ry
                Next j
                PaintExe(gr, k1a, Color.White, 0)

                'ベクトル表示
                DispDraw(gr)

                '表示側の材料の境界線
                For j = 1 To k2line
                    ks = KSideLine(k, k2d, j)
                    i = 1
                    If KcomSide = 0 Then
                        If KinnerLine(ks) <> 0 Then
                            i = 0
                        End If
                    End If
                    If i > 0 Then
                        i = 2 * j - 1
                        ip = KsurfPoint(i)
                        rx = Xscreen(ip)
                        ry = Yscreen(ip)
                        XYCalc(rx, ry)
                        rx1 = rx
                        ry1 = ry
                        For kk = 1 To 2
                            i = i + 1
                            If i > k1a Then
                                i = 1
                            End If
                            ip = KsurfPoint(i)
                            rx = Xscreen(ip)
                            ry = Yscreen(ip)
                            Call XYCalc(rx, ry)
                            gr.DrawLine(Pens.Black, rx1, ry1, rx, ry)
                            If kk = 1 Then
                                rx1 = rx
                                ry1 = ry
                            End If
                        Next kk
                    End If
                Next j
            Next KL
        Else
            For k = k1 To k2
                If KdrawElem(k) > 0 Then

                    For k2d = 1 To mRside
                        If KindElem = 0 Then
                            Call SurfaceSet(k, k2d, KsurfPoint)
                        End If
                        ' The outline starts from the last point, so the loop closes the
                        ' eight-point polygon.
                        KL = KsurfPoint(k1a)
                        rx = Xscreen(KL)
                        ry = Yscreen(KL)
                        XYCalc(rx, ry)
                        rxa = rx
                        rya = ry
                        For KL = 1 To k1a
                            j = KsurfPoint(KL)
                            rx = Xscreen(j)
                            ry = Yscreen(j)
                            Call XYCalc(rx, ry)
                            gr.DrawLine(Pens.Black, rxa, rya, rx, ry)
                            rxa = rx
                            rya = ry
                        Next KL
                        'ベクトル表示
                        DispDraw(gr)

                    Next k2d
                End If
            Next k
        End If

    End Sub

    ''' <summary>
    ''' Str puts a leading space before non-negative numbers, hence the LTrim.
    ''' </summary>
    Private Sub TextDispAll()
        TextBox1.Text = LTrim(Str(DistFactor))
        TextBox2.Text = LTrim(Str(HFactor))
        TextBox3.Text = LTrim(Str(LineWidth))
        TextBox5.Text = LTrim(Str(Cvector))
        TextBox6.Text = LTrim(Str(Carrow))
        TextBox7.Text = LTrim(Str(KdispMat))

    End Sub
    ''' <summary>
    ''' Reads the text boxes into the parameters. LineWidth is held to 1..3, and a material number
    ''' above Nmat becomes 0. Once a frame exists, a change of material, distance or height asks for
    ''' reprojection. A change of Cvector also forces a full rebuild, since the tips depend on it.
    ''' Carrow and LineWidth are read directly by DispDraw and set no flag.
    ''' </summary>
    Private Sub TextInputAll()
        Dim k As Integer
        Dim rbuf As Single
        Dim rbuf2(3) As Single
        If InitFlag > 0 Then
            k = KdispMat
            rbuf2(1) = DistFactor
            rbuf2(2) = HFactor
            rbuf2(3) = Cvector
        End If

        DistFactor = CSng(Val(TextBox1.Text))
        HFactor = CSng(Val(TextBox2.Text))
        LineWidth = CInt(Val(TextBox3.Text))
        If LineWidth < 1 Then
            LineWidth = 1
        ElseIf LineWidth > 3 Then
            LineWidth = 3
        End If
        Cvector = CSng(Val(TextBox5.Text))
        Carrow = CSng(Val(TextBox6.Text))
        KdispMat = CInt(Val(TextBox7.Text))
        If KdispMat > Nmat Then
            KdispMat = 0
            TextBox7.Text = LTrim(Str(KdispMat))
        End If
        If InitFlag > 0 Then
            If k <> KdispMat Then
                KparamChange = 1
            End If
            For k = 1 To 3
                Select Case k
                    Case 1
                        rbuf = DistFactor
                    Case 2
                        rbuf = HFactor
                    Case 3
                        rbuf = Cvector
                End Select
                If rbuf <> rbuf2(k) Then
                    KparamChange = 1
                    If k = 3 Then
                        InitFlag = 0
                        ZRotate = 30.0F
                    End If
                End If
            Next k
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        PrintDocument1.Print()
        Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows every element again and rebuilds the view from the data with the starting rotation, as
    ''' a new history entry.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim k As Integer
        KE1 = 1
        KE2 = Nelem
        For k = 1 To Nelem
            KdrawElem(k) = 1
        Next k
        Nstore = Nstore + 1
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 0
        KparamChange = 1
        ZRotate = 30.0F

        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Redraws with the current orientation as a new history entry. It reprojects only if ParamInp
    ''' detects a parameter change.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        InitFlag = 2
        ZRotate = 0
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()

    End Sub

    ''' <summary>
    ''' Restores the default parameters into the text boxes without redrawing; the next redraw picks
    ''' them up. Before the first frame, dbuf2 stays 0, so all three defaults count as changes.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim k As Integer
        Dim dbuf As Single
        Dim dbuf2(3) As Single
        If InitFlag > 0 Then
            dbuf2(1) = DistFactor
            dbuf2(2) = HFactor
            dbuf2(3) = Cvector
        End If
        DistFactor = 3
        HFactor = 2
        Cvector = 1
        Carrow = 1
        LineWidth = 2
        Call TextDispAll()

        For k = 1 To 3
            Select Case k
                Case 1
                    dbuf = DistFactor
                Case 2
                    dbuf = HFactor
                Case 3
                    dbuf = Cvector
            End Select
            If dbuf <> dbuf2(k) Then
                KparamChange = 1
                If k = 3 Then
                    InitFlag = 0
                    ZRotate = 30.0F
                End If
            End If
        Next k
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim k, KE As Integer
        ' Activations and redraws that store no view can leave Nstore past the last slot, 8.
        If Nstore > 8 Then Nstore = 8
        ' Steps back one slot. KE holds the drag flag of the view being left: leaving a
        ' zoom-to-frame view rebuilds from the data with the starting rotation, otherwise the
        ' current orientation is kept.
        If Nstore > 0 Then
            Kbackward = -1
            KE = KMDragStore(Nstore)
            Nstore = Nstore - 1
            KcomSide = KcomStore(Nstore)
            KE1 = KE1Store(Nstore)
            KE2 = KE2Store(Nstore)
            KdispMat = KMatStore(Nstore)
            KrearTreat = KrearStore(Nstore)
            Carrow = CarrStore(Nstore)
            Cvector = DispFStore(Nstore)
            LineWidth = LineWStore(Nstore)
            DistFactor = DistFStore(Nstore)
            HFactor = HFactStore(Nstore)
            Call ParamDisp()
            For k = KE1 To KE2
                KdrawElem(k) = KdrawStore(Nstore, k)
            Next k
            KmouseDrag = 0
            KindRot = 0
            If KE > 0 Then
                InitFlag = 0
                ZRotate = 30.0F
            Else
                InitFlag = 2
                ZRotate = 0
            End If
            KparamChange = 1

            Call InitDrawExe()
            Kbackward = 0
        End If

    End Sub

    ''' <summary>
    ''' Switches between a window filling the working area and a fixed 816×651 window. It redraws as
    ''' a rotation-type frame (KindRot 1), so no history entry is stored, on a new bitmap matching
    ''' the new box size.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If Kscreen = 0 Then
            Kscreen = 1
        Else
            Kscreen = 0
        End If
        Call OptFileOut()
        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 160)
        Else
            Me.SetDesktopBounds(0, 0, 816, 651)  '全画面
            PictureBox1.Size = New Size(600, 450)
        End If
        InitFlag = 2
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        ZRotate = 0.0F
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Resets orientation to the starting rotation without storing a history entry.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ZRotate = 30
        InitFlag = 0 'DrawExecute(sub)の場合分け
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        Call InitDrawExe()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim objectPlaneCut As New E3DPlaneCut
        objectPlaneCut.Show()
    End Sub

    ''' <summary>
    ''' Left with Shift starts a rotation gesture, left alone starts a zoom frame, middle starts a
    ''' pan, and right picks a node. Presses on the box border or outside it are ignored.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 Then
                        If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                            Xmb = e.X
                            Ymb = e.Y
                            Xmouse(1) = Xmb
                            Ymouse(1) = Ymb
                            Xmouse(2) = Xmb
                            Ymouse(2) = Ymb
                        End If
                    End If
                Else
                    If e.X > 0 And e.Y > 0 Then
                        If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                            Xmb = e.X
                            Ymb = e.Y
                            Xmouse(1) = Xmb
                            Ymouse(1) = Ymb
                            ' A click without a drag leaves both corners here.
                            Xmouse(2) = Xmb
                            Ymouse(2) = Ymb
                            KmouseDrag = 1
                        End If
                    End If
                End If
            Case Windows.Forms.MouseButtons.Middle
                If e.X > 0 And e.Y > 0 Then
                    If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xm0 = e.X
                        Ym0 = e.Y
                        ' A release before the preview moves pans by nothing.
                        Xm1 = Xm0
                        Ym1 = Ym0
                    End If
                End If
            Case Windows.Forms.MouseButtons.Right
                If KrearTreat > 0 Then
                    Dim kps As Integer
                    Dim rx As Single
                    Dim ry As Single
                    ' Turns the click into bitmap pixels by undoing the pan and zoom. For example,
                    ' Xmove 50, DrawRatio 2 and e.X 250 give rx = 100.
                    rx = (e.X - Xmove) / DrawRatio
                    ry = (e.Y - Ymove) / DrawRatio
                    Call MousePointSearch(kps, rx, ry)
                    KmousePoint = kps
                    Call ReDrawExe()
                End If
        End Select
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        PictureBox1.Select()
    End Sub

    ''' <summary>
    ''' Updates the gesture that MouseDown started. Shift drags only track the end point. Frame
    ''' drags erase the old XOR frame and draw a new, normalised one. Middle drags preview the pan
    ''' by redrawing the bitmap offset, without changing Xmove.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Dim x0 As Integer
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 Then
                        If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                            Xmb = e.X
                            Ymb = e.Y
                            Xmouse(2) = Xmb
                            Ymouse(2) = Ymb
                        End If
                    End If
                End If
            Else
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 Then
                        If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                            If KmouseDrag > 1 Then
                                Call DrawFocusRect2()
                                KmouseDrag = 1
                            End If
                            ' The frame runs from the press point, kept in Xmb and Ymb, to here.
                            Xmouse(1) = Xmb
                            Ymouse(1) = Ymb
                            Xmouse(2) = e.X
                            Ymouse(2) = e.Y
                            ' Corners are swapped so that corner 1 is top-left; DrawFocusRect2 and
                            ' the later zoom both expect this.
                            If Xmouse(1) > Xmouse(2) Then
                                x0 = CInt(Xmouse(1))
                                Xmouse(1) = Xmouse(2)
                                Xmouse(2) = x0
                            End If
                            If Ymouse(1) > Ymouse(2) Then
                                x0 = CInt(Ymouse(1))
                                Ymouse(1) = Ymouse(2)
                                Ymouse(2) = x0
                            End If
                            XYfocus.X = CInt(Xmouse(1))
                            XYfocus.Y = CInt(Ymouse(1))
                            XYfocus.Width = CInt(Xmouse(2) - Xmouse(1))
                            XYfocus.Height = CInt(Ymouse(2) - Ymouse(1))
                            Call DrawFocusRect2()

                            KmouseDrag = 2
                        End If
                    End If
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then

            Dim kbf1 As Integer = 5
            ' The preview redraws only after 5 px of movement from the press and from the last
            ' preview, which limits repaints.
            If Math.Abs(e.X - Xm0) > kbf1 Or Math.Abs(e.Y - Ym0) > kbf1 Then
                If Math.Abs(e.X - Xm1) > kbf1 Or Math.Abs(e.Y - Ym1) > kbf1 Then
                    If e.X > 0 And e.Y > 0 Then
                        If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                            Xm1 = e.X
                            Ym1 = e.Y
                            Dim ix, iy As Integer
                            Dim w, h, x1, y1 As Single
                            x1 = Xmove + Xm1 - Xm0
                            y1 = Ymove + Ym1 - Ym0

                            Dim gr As Graphics = PictureBox1.CreateGraphics()
                            w = DrawRatio * PicImage.Width
                            h = DrawRatio * PicImage.Height
                            ix = CInt(w)
                            iy = CInt(h)
                            gr.Clear(Color.White)
                            gr.DrawImage(PicImage, x1, y1, ix, iy)
                            gr.Dispose()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes a gesture. Shift drags longer than 50 px rotate the model, plain left drags offer
    ''' a zoom to the frame, and middle drags commit the pan offset.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim kxy, k1 As Integer
        Dim dxy1, dxy2, dxy3, dxy4, rad, Rtheta, R1, R2 As Single
        Dim ks1, ks2 As Integer
        Dim Kbuf(4, 4) As Single
        Dim gr As Graphics = PictureBox1.CreateGraphics()
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                KindRot = 1
                InitFlag = 2
                ks1 = CInt(Xmouse(2) - Xmouse(1))
                ks2 = CInt(Ymouse(2) - Ymouse(1))
                If Math.Abs(ks1) > 50 Or Math.Abs(ks2) > 50 Then

                    dxy1 = 0.2 * PictureBox1.Width
                    dxy2 = 0.8 * PictureBox1.Width
                    dxy3 = 0.2 * PictureBox1.Height
                    dxy4 = 0.8 * PictureBox1.Height
                    ' Drags inside the top or bottom 20% band turn by 3 × ks1 / 50 and drags
                    ' inside the left or right band turn by 3 × ks2 / 50, so a 100 px drag passes
                    ' 6. Other drags rotate about the line of sight.
                    If Ymouse(1) < dxy3 And Ymouse(2) < dxy3 Or Ymouse(1) > dxy4 And Ymouse(2) > dxy4 Then
                        '横回転
                        rad = CSng(3.0 * ks1 / 50)
                        Call TmatrixCalD(0, 0, rad, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                    ElseIf Xmouse(1) < dxy1 And Xmouse(2) < dxy1 Or Xmouse(1) > dxy2 And Xmouse(2) > dxy2 Then
                        '縦回転
                        rad = CSng(3.0 * ks2 / 50)
                        Call TmatrixCalD(rad, 0, 0, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                    Else
                        ' R1 and R2 are twice the drag midpoint, so comparing them with the full
                        ' width and height finds the quadrant: 2 top-left, 1 top-right, 3
                        ' bottom-left, 4 bottom-right. RotateCalc can return kxy ≤ 0 to cancel.
                        R1 = Xmouse(1) + Xmouse(2)
                        R2 = Ymouse(1) + Ymouse(2)
                        If R2 < PictureBox1.Height Then
                            If R1 < PictureBox1.Width Then
                                kxy = 2
                            Else
                                kxy = 1
                            End If
                        Else
                            If R1 < PictureBox1.Width Then
                                kxy = 3
                            Else
                                kxy = 4
                            End If
                        End If
                        Call RotateCalc(kxy, Rtheta)
                        If kxy <= 0 Then
                            gr.Dispose()
                            Exit Sub
                        End If
                        ' EyeAngle is the eye elevation in degrees. Eyeh = 2R and Rlenmodel = 3R
                        ' give atan(2/3) ≈ 33.7°. The tilt by 90 − EyeAngle, the turn by Rtheta
                        ' and the opposite tilt are combined, in that order, before ModelTrans.
                        EyeAngle = Math.Atan(Eyeh / Rlenmodel) * 180 / 3.141593F
                        Call TmatrixCalE(90 - EyeAngle, 0, 0, TransMat)
                        Call TmatrixCalD(0, 0, Rtheta, Kbuf)
                        '回転行列の直交行列化
                        Call TmatMulti(TransMat, Kbuf)
                        Call TmatrixCalE(EyeAngle - 90, 0, 0, TransMat)
                        Call TmatMulti(Kbuf, TransMat)
                        '三次元モデルデータの変換
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                    End If
                    ' 2 reprojects without recomputing the eye height; the view shift done by the
                    ' rotation is kept.
                    KparamChange = 2
                    Call InitDrawExe()
                    Xmouse(1) = Xmouse(2)
                    Ymouse(1) = Ymouse(2)
                End If
            Else
                Dim ke As Integer = 0
                KindRot = 0
                Call DrawFocusRect(gr)
                dxy1 = Xmouse(1)
                dxy3 = Ymouse(1)
                dxy2 = Xmouse(2)
                dxy4 = Ymouse(2)
                ks1 = MsgBox("選択領域を拡大しますか？", vbYesNo, "画像の拡大")
                If ks1 = MsgBoxResult.Yes Then
                    ' Frame corners are converted from displayed pixels to bitmap pixels, as for
                    ' the right-click pick.
                    Xmouse(1) = (dxy1 - Xmove) / DrawRatio
                    Ymouse(1) = (dxy3 - Ymove) / DrawRatio
                    Xmouse(2) = (dxy2 - Xmove) / DrawRatio
                    Ymouse(2) = (dxy4 - Ymove) / DrawRatio
                    Call MouseCalc()
                    kxy = KE1
                    ks2 = KE2
                    ' KdrawElem for KE1..KE2 is saved before ElemSearch, so that a frame
                    ' containing no element restores both the range and the flags.
                    Dim kbuf2(Nelem) As Integer
                    For k1 = kxy To ks2
                        kbuf2(k1) = KdrawElem(k1)
                    Next k1
                    Call ElemSearch(KE1, KE2)
                    If KE1 < 1 Then
                        MsgBox("拡大する要素がありません！", vbOKOnly, "操作エラー")
                        KE1 = kxy
                        KE2 = ks2
                        For k1 = kxy To ks2
                            KdrawElem(k1) = kbuf2(k1)
                        Next k1
                    Else
                        ke = 1
                    End If
                End If
                If ke = 0 Then
                    Call ReDrawExe()
                Else
                    ' A successful zoom becomes a new history entry. KmouseDrag 1 makes
                    ' DrawExecute keep the model unrecentred and stores the drag flag that Button6
                    ' later checks.
                    Nstore = Nstore + 1
                    KmouseDrag = 1
                    InitFlag = 0
                    KparamChange = 1
                    PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)

                    Call InitDrawExe()
                End If
                KmouseDrag = 0
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            '平行移動
            KindRot = 0
            Xmove = Xmove + Xm1 - Xm0
            Ymove = Ymove + Ym1 - Ym0
        End If
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Zooms by 10% per wheel event about the cursor. The new offset keeps the bitmap point under
    ''' the cursor fixed: with Xmove 0 and e.X 200, zooming in gives Xmove = 200 − 1.1 × 200 = −20.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        Dim w, h, x1, y1 As Single
        Dim ix, iy As Integer
        Dim zbf As Single
        If e.Delta = 0 Then
            Exit Sub
        End If
        x1 = CInt(e.X - Xmove)
        y1 = CInt(e.Y - Ymove)

        Dim gr As Graphics = PictureBox1.CreateGraphics()
        If e.Delta > 0 Then
            zbf = 1.1
        Else
            zbf = 0.9
        End If
        DrawRatio = zbf * DrawRatio
        Xmove = e.X - zbf * x1
        Ymove = e.Y - zbf * y1

        w = DrawRatio * PicImage.Width
        h = DrawRatio * PicImage.Height
        ix = CInt(w)
        iy = CInt(h)
        gr.Clear(Color.White)
        gr.DrawImage(PicImage, Xmove, Ymove, ix, iy)
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Prints the title, the vector label, the distance and height factors, and the current bitmap
    ''' scaled to 600×450.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim gr As Graphics = e.Graphics
        Dim StrBuf As String
        Dim fontA As New Font("ＭＳ ゴシック", 12)
        Dim fontB As New Font("ＭＳ ゴシック", 10)
        Dim brush As Brush = New SolidBrush(Drawing.Color.Black)
        gr.DrawString(Title, fontA, brush, 20, 20)
        gr.DrawString(LabBuf, fontB, brush, 20, 40)
        StrBuf = "    視点とモデルの距離倍率＝"
        StrBuf = StrBuf + Str(DistFactor)
        gr.DrawString(StrBuf, fontB, brush, 20, 60)
        StrBuf = "    視点の高さ倍率＝"
        StrBuf = StrBuf + Str(HFactor)
        gr.DrawString(StrBuf, fontB, brush, 20, 80)
        gr.DrawImage(PictureBox1.Image, 20, 100, 600, 450)
        fontA.Dispose() : fontB.Dispose() : brush.Dispose()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' A nonzero KE3DCut(1) triggers a full rebuild with the starting rotation and is then cleared.
    ''' Otherwise the current orientation is redrawn. Either way a history entry is requested.
    ''' </summary>
    Private Sub ElMa3DPos6_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If KE3DCut(1) = 0 Then
            InitFlag = 2
            ZRotate = 0
        Else
            InitFlag = 0
            ZRotate = 30.0F
            KparamChange = 1
            KE3DCut(1) = 0
        End If
        Nstore = Nstore + 1
        Call InitDrawExe()
    End Sub

    Private Sub ElMa3DPos6_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
Handles Me.KeyDown
        ' KeyShift stays 1 until any key is released, which makes the next left drag a rotation.
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then
            KeyShift = 1
        End If
    End Sub

    Private Sub ElMa3DPos6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape removes the picked-node label and keeps zoom and pan.
        If e.KeyChar = ChrW(Keys.Escape) And KmousePoint > 0 Then
            KmousePoint = 0
            Call ReDrawExe()
        End If

    End Sub

    Private Sub ElMa3DPos6_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyUp
        KeyShift = 0
    End Sub

    ''' <summary>
    ''' Sizes the per-node arrays (1-based) and Tu (three slots per node), then reads the vectors
    ''' before any drawing. Defaults are set only while DistFactor is still 0. The history is
    ''' cleared, and the first frame is built with a full rebuild.
    ''' </summary>
    Private Sub ElMa3DPos6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ReDim Xmodel2(Npoint)
        ReDim Ymodel2(Npoint)
        ReDim Zmodel2(Npoint)
        ReDim Xscreen2(Npoint)
        ReDim Yscreen2(Npoint)
        ReDim Xview2(Npoint)
        ReDim Yview2(Npoint)
        ReDim Zview2(Npoint)
        ReDim Xmouse(2)
        ReDim Ymouse(2)
        ReDim Tu(3 * Npoint)
        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 160)
        Else
            Me.SetDesktopBounds(0, 0, 820, 651)  '全画面
            PictureBox1.Size = New Size(600, 450)
        End If
        Call CfileInput1U(Fy)

        Label1.Text = Title
        KrearTreat = 1
        KcomSide = 1
        ' DispRatio ≈ 0.0519: the largest arrow is drawn about 5% of the model diagonal long when
        ' Cvector is 1.
        DispRatio = 3 / 1.75 / 33
        Rlenmax = 0
        If DistFactor = 0 Then
            DistFactor = 3
            HFactor = 2
            Cvector = 1
            Carrow = 1
        End If
        LineWidth = 2
        Call ParamDisp()
        ReDim KdrawStore(8, Nelem)
        Nstore = 0

        KmouseDrag = 0
        InitFlag = 0
        KparamChange = 1
        KindRot = 0
        ZRotate = 30.0F
        DispmagStd = 0
        KmousePoint = 0
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)

        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' With no rear treatment, KcomSide is forced to 1; RadioButton3 below forces rear treatment
    ''' on. So KcomSide 0 occurs only together with KrearTreat 1.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        KrearTreat = 0
        KcomSide = 1
        RadioButton4.Checked = True
    End Sub

    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        KrearTreat = 1
    End Sub
    Private Sub RadioButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.Click
        KcomSide = 0
        KrearTreat = 1
        RadioButton2.Checked = True
    End Sub

    Private Sub RadioButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.Click
        KcomSide = 1
    End Sub

    ''' <summary>
    ''' Keeps the window at least 820×651 and redraws into a new bitmap that fits the new box.
    ''' DrawAreaSet runs before drawing so the margins follow the new size; zoom and pan are reset.
    ''' </summary>
    Private Sub ElMa3DPos6_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If InitFlag > 0 Then
            If Me.Width < 820 Then
                Me.Width = 820
            End If
            If Me.Height < 651 Then
                Me.Height = 651
            End If
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 160)
            InitFlag = 2
            KparamChange = 1
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)

            '以下は InitDrawExe()を少し書き換えたもの
            PictureBox1.Image = PicImage
            Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
            Call DrawAreaSet()
            gr.Clear(Color.White)
            Call DrawExecute(gr)
            DrawRatio = 1
            Xmove = 0
            Ymove = 0
            gr.Dispose()
        End If
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim MShift As New MouseShift
        MShift.Show()
    End Sub
End Class
