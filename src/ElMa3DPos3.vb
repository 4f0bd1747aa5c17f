Public Class ElMa3DPos3
    ''-----------------------------------------------
    '' 標準の座標系（視点の座標）
    ''      Ｘ軸：モデルの正面から見て右方向
    ''      Ｙ軸：モデルの正面から見て下から上に向かう方向
    ''      Ｚ軸：モデルの正面から見て前から後に向かう方向
    ''-----------------------------------------------
    '' 外形線のみ書く場合は、紙が白い場合白い方向の
    ''辺は白く描画しないと誤りになるので、（一般的には）
    ''内側領域を以下の正規化方向で求める。
    ''１：第１-第２節点の向き（反時計回り）が
    ''２：小さい節点から大きな節点へ
    ''などの約束を設けて内側向き法線を求める

    Dim PicImage As Bitmap
    ''' <summary>
    ''' Holds the quantity name, the legend MIN, MAX and division count, and the value range
    ''' actually drawn; DrawExecute builds it and the print handler prints it again under the title.
    ''' </summary>
    Dim LabBuf As String

    ''' <summary>
    ''' InitFlag 0 makes DrawExecute redo the axis check and range label (and recentre unless a zoom
    ''' set KmouseDrag), and InitDrawExe sets it back to 2. Kbackward is -1 only while the back
    ''' button redraws, so that draw stores no history. KeyShift is 1 while Shift is down and turns
    ''' a left drag into a rotation. A nonzero KindRot selects OuterReset over InnerCheck2 and stops
    ''' the history store. KmouseDrag is 1 after a left press or a zoom, and 2 while a rubber-band
    ''' frame is on screen.
    ''' </summary>
    Dim InitFlag, Kbackward, KeyShift, KindRot, KmouseDrag, Knum1, Knum2 As Integer

    ''' <summary>
    ''' KparamChange nonzero makes DrawExecute reproject and re-sort; 1 also recomputes the eye
    ''' height from HFactor, while 2 (set after a rotation) keeps it. Nstore is the history slot the
    ''' next draw writes, kept within 0..8. Num1 and Num2 are the node numbers holding the smallest
    ''' and largest drawn value.
    ''' </summary>
    Dim KparamChange, Nstore, Num1, Num2 As Integer
    ''' <summary>
    ''' A picture-box pixel equals the bitmap pixel times DrawRatio plus Xmove or Ymove. Xm0 and Ym0
    ''' are the middle-button press point, Xm1 and Ym1 the last pan preview point, and Xmb and Ymb
    ''' the left-button press point.
    ''' </summary>
    Dim DrawRatio, Xm0, Ym0, Xm1, Ym1, Xmb, Ymb, Xmove, Ymove As Single
    ''' <summary>
    ''' Normalized rubber-band rectangle in picture-box pixels, rewritten on each left-drag move.
    ''' </summary>
    Dim XYfocus As Rectangle
    ''' <summary>
    ''' Ksnum holds the triangle side (1..3) on which each contour crossing of the current level
    ''' lies, and Ksnumb keeps the crossings of the previous level drawn in the same triangle. Knum
    ''' holds the three node numbers of the current triangle, read by TriAngleSet.
    ''' </summary>
    Dim Ksnumb(2), Ksnum(3), Knum(3) As Integer
    ''' <summary>
    ''' Color index (0..511) per contour level, same index range as Zstd, filled by IsoDraw and
    ''' passed to ColorSet.
    ''' </summary>
    Dim Kstd() As Integer
    ''' <summary>
    ''' Xbuf/Ybuf are the current triangle's corners in pixels after XYCalc; Xdumy/Ydumy are the
    ''' same corners before XYCalc; Xside/Yside are the crossing points of the current level (up to
    ''' three) and Xsideb/Ysideb those of the previous level (up to two).
    ''' </summary>
    Dim Xbuf(3), Xdumy(3), Xside(3), Xsideb(2) As Single
    Dim Ybuf(3), Ydumy(3), Yside(3), Ysideb(2) As Single
    ''' <summary>
    ''' Value at each corner of the current triangle, or 0 for every corner when IsoDraw excludes
    ''' the element.
    ''' </summary>
    Dim Zdumy(3) As Single
    ''' <summary>
    ''' Contour level values, indices 0..NDisp; Zstd(0) is the legend minimum and Zstd(NDisp) the
    ''' maximum.
    ''' </summary>
    Dim Zstd() As Single
    ''' <summary>
    ''' Smallest and largest Tu over all nodes of the drawn elements, found by RangeCalc.
    ''' </summary>
    Dim Zmax, Zmin As Single
    ''' <summary>
    ''' History of up to nine view states (slots 0..8): side-line mode in KcomStore and per-element
    ''' visibility in KdrawStore(slot, element).
    ''' </summary>
    Dim KcomStore(8), KdrawStore(,) As Integer
    ''' <summary>
    ''' Per-slot element range, material filter and drag flag; the drag flag tells the back button
    ''' whether the restored view needs recentring.
    ''' </summary>
    Dim KE1Store(8), KE2Store(8), KMatStore(8), KMDragStore(8) As Integer
    ''' <summary>
    ''' Per-slot distance and eye-height factors, restored into DistFactor and HFactor by the back
    ''' button.
    ''' </summary>
    Dim DistFStore(8), HFactStore(8) As Single

    ''' <summary>
    ''' Maps a color index 0..511 to a blue-cyan-green-yellow-red ramp, one quarter per 128 steps.
    ''' Example: kdiv 300 falls in quarter 2, ka = 44, giving RGB (88, 255, 0).
    ''' </summary>
    Private Sub ColorSet(ByVal kdiv As Integer, ByRef colorx As Color)
        Dim ka As Integer

        ' The quotient picks the quarter; an index of 512 or more matches no case and leaves
        ' colorx as the caller passed it, which Kstd never reaches because IsoDraw caps it at 511.
        Select Case CInt(Int(kdiv / 128))
            Case 3
                ka = kdiv - 384
                colorx = Color.FromArgb(255, 255 - 2 * ka, 0)
            Case 2
                ka = kdiv - 256
                colorx = Color.FromArgb(2 * ka, 255, 0)
            Case 1
                ka = kdiv - 128
                ' Blue falls from 255 while green rises from 93; at ka = 127 the result is (0,
                ' 252, 1), meeting the start of quarter 2 at (0, 255, 0).
                colorx = Color.FromArgb(0, 93 + 1.25 * ka, 255 - 2 * ka)
            Case 0
                ' First quarter: green 0.75*kdiv and blue 127+kdiv, so kdiv 127 gives (0, 95,
                ' 254), close to the (0, 93, 255) at the start of quarter 1.
                colorx = Color.FromArgb(0, 0.75 * kdiv, 127 + kdiv)
        End Select
    End Sub
    ''' <summary>
    ''' With three crossings a level passes through one corner (recorded twice, once for each side
    ''' meeting there) and cuts the opposite side once; this reorders Ksnum, Xside and Yside so the
    ''' two equal points sit in entries 1 and 2 and the distinct point in entry 3.
    ''' </summary>
    Private Sub CP3Prep()
        Dim i, j, k, im As Integer
        Dim ks(3), ksb(3) As Integer
        Dim xb(3), yb(3) As Single

        ' Finds the first pair of entries with identical coordinates; k stops both loops once
        ' found.
        k = 0
        For i = 1 To 2
            For j = i + 1 To 3
                If Xside(i) = Xside(j) And Yside(i) = Yside(j) Then
                    ks(1) = i
                    ks(2) = j
                    k = 1
                    Exit For
                End If
            Next j
            If k > 0 Then Exit For
        Next i
        ' Entry 3 takes whichever index was not part of the equal pair.
        For i = 1 To 3
            If i <> ks(1) And i <> ks(2) Then
                ks(3) = i
                Exit For
            End If
        Next i
        ' Copies first so the permutation below reads unmodified values while overwriting the
        ' fields.
        For i = 1 To 3
            ksb(i) = Ksnum(i)
            xb(i) = Xside(i)
            yb(i) = Yside(i)
        Next i
        For i = 1 To 3
            im = ks(i)
            Ksnum(i) = ksb(im)
            Xside(i) = xb(im)
            Yside(i) = yb(im)
        Next i
    End Sub
    ''' <summary>
    ''' Draws a level that passes through corner k and crosses the opposite side, then cuts the
    ''' crossing list back to two points so later levels can treat it as an ordinary segment. kind
    ''' &gt; 0 with fill on paints the part below the level; otherwise only the contour line is
    ''' drawn.
    ''' </summary>
    Private Sub CP3Treat(ByRef gr As Graphics, ByVal idiv As Integer, ByVal colorx As Color, ByVal kind As Integer)
        Dim i, j, k, ks1, ks2, ksm As Integer

        Dim color1 As Pen
        color1 = New Pen(colorx)

        ks1 = Ksnum(1)
        ks2 = Ksnum(2)
        ' After CP3Prep, sides Ksnum(1) and Ksnum(2) both contain the corner, so CrossNode returns
        ' that corner number in k.
        CrossNode(ks1, ks2, k)
        ' j becomes the first other corner whose value lies below this level, which is the corner
        ' on the low side of the cut.
        For i = 1 To 3
            If i <> k Then
                If Zdumy(i) < Zstd(idiv) Then
                    j = i
                    Exit For
                End If
            End If
        Next i
        ' The filled triangle is the corner k, the crossing on the opposite side and corner j,
        ' i.e. the region below the level.
        If kind > 0 And Kcolorfill > 0 Then
            Xdraw(1) = Xbuf(k)
            Xdraw(2) = Xside(3)
            Xdraw(3) = Xbuf(j)
            Ydraw(1) = Ybuf(k)
            Ydraw(2) = Yside(3)
            Ydraw(3) = Ybuf(j)
            PaintExe(gr, 3, colorx, 0)
        Else
            gr.DrawLine(color1, Xbuf(k), Ybuf(k), Xside(3), Yside(3))
        End If
        ' ksm is the side joining k and j.
        SideNumber(k, j, ksm)
        ' The crossing recorded on side ksm is dropped, keeping the one recorded on the side from
        ' k toward the higher corner plus the opposite-side crossing.
        If Ksnum(1) = ksm Then
            i = 1
        Else
            i = 2
        End If
        Select Case i
            Case 1
                For j = 1 To 2
                    Ksnum(j) = Ksnum(j + 1)
                    Xside(j) = Xside(j + 1)
                    Yside(j) = Yside(j + 1)
                Next j
            Case 2
                Ksnum(2) = Ksnum(3)
                Xside(2) = Xside(3)
                Yside(2) = Yside(3)
        End Select
        ' Keeps the two remaining crossings in ascending side order, which later comparisons with
        ' Ksnumb rely on.
        If Ksnum(1) > Ksnum(2) Then SideChange(1, 2)
    End Sub
    ''' <summary>
    ''' Given two side numbers, returns in kc the corner they share: side 1 joins corners 1-2, side
    ''' 2 joins 2-3, side 3 joins 3-1. Example: sides 1 and 2 leave side 3 unused; its opposite
    ''' corner is 2, which is shared by sides 1 and 2.
    ''' </summary>
    Private Sub CrossNode(ByVal ks1 As Integer, ByVal ks2 As Integer, ByRef kc As Integer)
        Dim i, k As Integer

        For i = 1 To 3
            If i <> ks1 And i <> ks2 Then
                k = i
                Exit For
            End If
        Next i
        Select Case k
            Case 1
                kc = 3
            Case 2
                kc = 1
            Case 3
                kc = 2
        End Select
    End Sub
    ''' <summary>
    ''' Returns in kstart and kend the first and last level indices to process for a triangle whose
    ''' values span zlow..zhigh, or kstart = -1 when the span misses the legend range. Example: Zstd
    ''' = 0,10,20,30 with zlow 5 and zhigh 25 gives kstart 0 (the band holding 5) and kend 2 (the
    ''' highest level not above 25).
    ''' </summary>
    Private Sub DivSet(ByRef kstart As Integer, ByRef kend As Integer, ByVal ndiv As Integer, ByVal zhigh As Single, ByVal zlow As Single)
        Dim i, k, kr As Integer

        ' Entirely below the lowest level or (next test) entirely above the highest: nothing to
        ' draw.
        If zhigh < Zstd(0) Then
            kstart = -1
            Exit Sub
        End If
        If zlow > Zstd(ndiv) Then
            kstart = -1
            Exit Sub
        End If
        ' Below the legend minimum starts at level 0; otherwise kstart is the lower level of the
        ' band holding zlow.
        If zlow < Zstd(0) Then
            kstart = 0
        Else
            kr = 0
            For i = 1 To ndiv
                If zlow < Zstd(i) Then
                    kstart = i - 1
                    kr = 1
                    Exit For
                End If
            Next i
            ' Reached only when zlow equals Zstd(ndiv), since larger zlow already returned.
            If kr = 0 Then kstart = ndiv
        End If
        ' The downward search always stops by index 0, because zhigh >= Zstd(0) was checked above.
        If zhigh >= Zstd(ndiv) Then
            kend = ndiv
        Else
            For i = ndiv - 1 To 0 Step -1
                If zhigh >= Zstd(i) Then
                    kend = i
                    Exit Sub
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Sets the plot margins in picture-box pixels; the 170 px on the right leave room for the
    ''' legend drawn from Xupper+35. Example: a 720 px wide box gives Xupper 550. Must run before
    ''' drawing whenever the box size changes.
    ''' </summary>
    Private Sub DrawAreaSet()
        Xlower = 30.0!
        Xupper = PictureBox1.Width - 170.0!
        Ylower = 40.0!
        Yupper = PictureBox1.Height - 40.0!
    End Sub
    ''' <summary>
    ''' Recomputes whatever the flags ask for, draws the contour image into gr, and records the view
    ''' in the history slot Nstore. The DPI and plot size are passed to DrawScale.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)
        Dim zaxis As Single

        Dim label As String = ""
        Dim i, isw, j, k, km, ni As Integer
        Dim Iconpi As Single = gr.DpiX
        Dim Iconpj As Single = gr.DpiY
        Dim MxMinusXlower As Single = Xupper - Xlower
        Dim MyMinusYlower As Single = Yupper - Ylower
        ' Reading the text boxes first can set KparamChange, or reset InitFlag to 0 when the
        ' material filter changed.
        ParamInp()
        ' A positive KdispMat hides every element of another material; a negative one hides
        ' elements of material -KdispMat. Only hiding happens here: visibility is restored by
        ' Button3, the back button or a zoom's backup.
        If Nmat > 1 And KdispMat <> 0 Then
            If KdispMat > 0 Then
                For i = 1 To Nelem
                    If NumMat(i) <> KdispMat Then KdrawElem(i) = 0
                Next i
            Else
                ni = -KdispMat
                For i = 1 To Nelem
                    If NumMat(i) = ni Then KdrawElem(i) = 0
                Next i
            End If
        End If
        ' Full initialization path, taken on load, reset, returning from the plane-cut form, a
        ' material change or a zoom.
        If InitFlag = 0 Then
            AxisCheck(KE1, KE2, zaxis)
            ' Rlenmax is set from the axis check only once, while it is still zero, so later zooms
            ' keep the same length scale.
            If Rlenmax = 0.0! Then Rlenmax = zaxis
            ' After a zoom (KmouseDrag 1) the model keeps its current position and orientation;
            ' otherwise it is recentred from the original coordinates, which discards any
            ' rotations applied since.
            If KmouseDrag = 0 Then
                For j = 1 To 3
                    CenterPos(j) = 0.5 * (AxisMin(j) + AxisMax(j))
                Next j
                ' Centre is the midpoint of the bounding box per axis, subtracted from every
                ' point.
                For i = 1 To Npoint
                    Xmodel(i) = Xdata(i) - CenterPos(1)
                    Ymodel(i) = Ydata(i) - CenterPos(2)
                    Zmodel(i) = Zdata(i) - CenterPos(3)
                Next i
                ' Eye height scales with the model size; HFactor defaults to 2.
                Eyeh = Rlenmax * HFactor
                ' Applies the base rotation ZRotate (30 on a reset, 0 otherwise) about the third
                ' axis to the freshly centred model.
                TmatrixCalD(0.0!, 0.0!, ZRotate, TransMat)
                ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
            End If
            label = "X座標 " + Str(AxisMin(1)) + "～" + Str(AxisMax(1))
            label = label + "    Y座標 " + Str(AxisMin(2)) + "～" + Str(AxisMax(2))
            label = label + "    Z座標 " + Str(AxisMin(3)) + "～" + Str(AxisMax(3))
            Label12.Text = label
        End If
        ' Reprojection path; when KparamChange is 0 only IsoDraw runs, reusing the screen
        ' coordinates, order and range computed last time.
        If KparamChange > 0 Then
            ' A value of 2, set after a mouse rotation, skips this line so the eye height survives
            ' the rotation.
            If KparamChange = 1 Then Eyeh = Rlenmax * HFactor
            Rlenmodel = Rlenmax * DistFactor
            CoordiChange(Rlenmodel)
            zaxis = 0.8 * Rlenmax
            PerspecCalc(KE1, KE2, zaxis, Xview, Yview, Zview, Xscreen, Yscreen)
            AxisCheck2(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            DrawScale(Iconpi, Iconpj, MxMinusXlower, MyMinusYlower, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            ' A rotation (KindRot nonzero) uses OuterReset; otherwise KSelem is resized and
            ' InnerCheck2 recomputes, followed by EyeCheck and SurfSort which set the drawing
            ' order read by IsoDraw.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                InnerCheck2(KE1, KE2)
            Else
                OuterReset(KE1, KE2)
            End If
            EyeCheck(KE1, KE2)
            SurfSort(KE1, KE2)

            ' Zmin/Zmax must be found before the label and SpecPointCheck use them.
            RangeCalc(KE1, KE2)
            ' KindField selects the field type and Kvalue the quantity within it; a Kvalue with no
            ' case leaves the label empty.
            Select Case KindField
                Case 0
                    Select Case Kvalue
                        Case 1
                            label = "電位"
                        Case 2
                            label = "電束密度Ｄx"
                        Case 3
                            label = "電束密度Ｄy"
                        Case 4
                            label = "電束密度Ｄz"
                        Case 5
                            label = "全電束密度"
                    End Select
                Case 1
                    Select Case Kvalue
                        Case 1
                            label = "磁位"
                        Case 2
                            label = "磁束密度Ｂx"
                        Case 3
                            label = "磁束密度Ｂy"
                        Case 4
                            label = "磁束密度Ｂz"
                        Case 5
                            label = "全磁束密度"
                    End Select
                Case 2
                    Select Case Kvalue
                        Case 1
                            label = "Ａx"
                        Case 2
                            label = "Ａy"
                        Case 3
                            label = "Ａz"
                        Case 4
                            label = "Ａ絶対値"
                        Case 5
                            label = "磁束密度Ｂx"
                        Case 6
                            label = "磁束密度Ｂy"
                        Case 7
                            label = "磁束密度Ｂz"
                        Case 8
                            label = "全磁束密度"
                    End Select
                Case Else
                    Select Case Kvalue
                        Case 1
                            label = "Ａx絶対値"
                        Case 2
                            label = "Ａy絶対値"
                        Case 3
                            label = "Ａz絶対値"
                        Case 4
                            label = "全Ａ絶対値"
                        Case 5
                            label = "電位絶対値"
                        Case 6
                            label = "Ｂx絶対値"
                        Case 7
                            label = "Ｂy絶対値"
                        Case 8
                            label = "Ｂz絶対値"
                        Case 9
                            label = "全Ｂ絶対値"
                        Case 10
                            label = "渦Ｊx絶対値"
                        Case 11
                            label = "渦Ｊy絶対値"
                        Case 12
                            label = "渦Ｊz絶対値"
                        Case 13
                            label = "全渦Ｊ絶対値"
                    End Select
            End Select
            ' Second line of Label1 and of the printout: legend MIN, MAX and division count, then
            ' the value range of the drawn elements.
            LabBuf = label + "  MIN、MAX、分割数＝" + Str(VdispMin)
            LabBuf = LabBuf + "、" + Str(VdispMax) + "、" + Str(NDisp)
            label = "        作画範囲の値＝" + Str(Zmin) + "～" + Str(Zmax)
            LabBuf = LabBuf + label
            Label1.Text = Title + vbCrLf + LabBuf

            ' Visibility of the extreme-value nodes is decided here, after sorting, because it
            ' depends on the face order.
            If KcontourPoint > 0 Then SpecPointCheck()
        End If
        ' Runs on every call, including light redraws such as Escape or a node pick.
        Call IsoDraw(gr, KE1, KE2, NDisp, VdispMin, VdispMax)

        ' The marker circle and labels go on top of the contour image.
        If KcontourPoint > 0 Or KmousePoint > 0 Then SpecPointDisp(gr)
        ' History is stored only for ordinary views: not during rotations, back-button redraws or
        ' node picks.
        If KindRot = 0 And Kbackward = 0 And KmousePoint = 0 Then
            ' When the next slot would be 9, slots 1..8 slide down to 0..7, slot 0 is lost, and
            ' the new state goes into slot 8.
            If Nstore > 8 Then
                Nstore = 8
                For j = 1 To Nstore
                    k = j - 1
                    For i = 1 To Nelem
                        KdrawStore(k, i) = KdrawStore(j, i)
                    Next i
                    KcomStore(k) = KcomStore(j)
                    KE1Store(k) = KE1Store(j)
                    KE2Store(k) = KE2Store(j)
                    KMatStore(k) = KMatStore(j)
                    KMDragStore(k) = KMDragStore(j)
                    DistFStore(k) = DistFStore(j)
                    HFactStore(k) = HFactStore(j)
                Next j
            End If
            ' Only the current element range KE1..KE2 is stored, and the back button restores the
            ' same range.
            For i = KE1 To KE2
                KdrawStore(Nstore, i) = KdrawElem(i)
            Next i
            KcomStore(Nstore) = KcomSide
            KE1Store(Nstore) = KE1
            KE2Store(Nstore) = KE2
            KMatStore(Nstore) = KdispMat
            KMDragStore(Nstore) = KmouseDrag
            DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor
        End If
        ' Both flags are one-shot: the next redraw is light unless a handler sets them again.
        KparamChange = 0
        KindRot = 0
        ' Lets pending window messages run so the new image appears before the handler returns.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Draws a dashed frame between the two mouse corners. Because DrawReversibleFrame inverts the
    ''' screen, drawing the same frame a second time removes it, which is how MouseMove erases the
    ''' previous frame.
    ''' </summary>
    Private Sub DrawFocusRect2()
        Dim rect As Rectangle
        Dim pointst, pointend As Point

        ' Orders each pair so the rectangle has non-negative width and height.
        If Xmouse(1) <= Xmouse(2) Then
            pointst.X = CInt(Xmouse(1))
            pointend.X = CInt(Xmouse(2))
        Else
            pointst.X = CInt(Xmouse(2))
            pointend.X = CInt(Xmouse(1))
        End If
        If Ymouse(1) <= Ymouse(2) Then
            pointst.Y = CInt(Ymouse(1))
            pointend.Y = CInt(Ymouse(2))
        Else
            pointst.Y = CInt(Ymouse(2))
            pointend.Y = CInt(Ymouse(1))
        End If
        ' DrawReversibleFrame works in screen coordinates, so both corners are converted from
        ' picture-box coordinates.
        pointst = PictureBox1.PointToScreen(pointst)
        pointend = PictureBox1.PointToScreen(pointend)
        rect.X = pointst.X
        rect.Y = pointst.Y
        rect.Width = pointend.X - pointst.X
        rect.Height = pointend.Y - pointst.Y
        ControlPaint.DrawReversibleFrame(rect, Color.DarkGray, FrameStyle.Dashed)
    End Sub
    ''' <summary>
    ''' Draws one triangle given by Xbuf/Ybuf (pixels) and Zdumy (values) for levels kstart..kend.
    ''' Color rule: the region just below level i gets color Kstd(i); with fill off only the contour
    ''' lines are drawn. Levels are handled in order and each one's crossings are saved so the next
    ''' level can fill the band between the two.
    ''' </summary>
    Private Sub ElemDraw(ByRef gr As Graphics, ByVal kstart As Integer, ByVal kend As Integer, ByVal ndiv As Integer, ByVal zhigh As Single, ByVal zlow As Single)
        Dim i, j, idiv, iside, ks1, ks2, kss1, icc As Integer
        Dim kc As Integer
        Dim ict, ksb, ksb2, kvx As Integer
        Dim ist, ien As Integer
        Dim istd As Integer
        Dim color1 As Color
        Dim icd, icn As Integer
        Dim icmax As Integer

        ' icn 1 means part of the triangle is below the lowest level, which is left unfilled.
        If zlow < Zstd(0) Then
            icn = 1
        Else
            icn = 0
        End If
        ' icmax 1 means part is above the highest level, so the final fill above the last level is
        ' skipped.
        If zhigh > Zstd(ndiv) Then
            icmax = 1
        Else
            icmax = 0
        End If
        ' ict stays 1 only when all three corner values are equal.
        ict = 1
        For i = 1 To 2
            For j = i + 1 To 3
                If Zdumy(i) <> Zdumy(j) Then
                    ict = 0
                    Exit For
                End If
            Next j
            If ict = 0 Then Exit For
        Next i
        If ict > 0 Then
            ' A flat triangle lying exactly on level kstart is always drawn (outline with fill
            ' off), in that level's color.
            If Zdumy(1) = Zstd(kstart) Then
                icd = 1
            Else
                icd = 0
            End If

            ' Otherwise a flat triangle is in the band above kstart and takes color kstart+1,
            ' capped at ndiv. Example: value 15 between levels 10 and 20 gives color index of
            ' level 20.
            If Kcolorfill = 0 Or icd > 0 Then
                ksb = kstart
            ElseIf kstart < ndiv Then
                ksb = kstart + 1
            Else
                ksb = ndiv
            End If
            If Kcolorfill > 0 Or icd > 0 Then
                Call ColorSet(Kstd(ksb), color1)
                TriAngleE(gr, color1)
            End If
            Exit Sub
        End If
        ksb2 = 0
        ' ksb2 stays 0 until the first level that produced crossings has been saved.
        For idiv = kstart To kend
            Call ColorSet(Kstd(idiv), color1)
            Dim colorx As New Pen(color1)
            Dim a1, a2, dz, fz, xb As Single

            kvx = 0
            ' Side iside runs from corner iside to the next corner, side 3 closing back to corner
            ' 1.
            For iside = 1 To 3
                If iside < 3 Then
                    ks1 = iside + 1
                Else
                    ks1 = 1
                End If
                If Zdumy(iside) <> Zdumy(ks1) Then
                    a1 = Zstd(idiv) - Zdumy(iside)
                    a2 = Zstd(idiv) - Zdumy(ks1)
                    ' A product of zero or less means the level lies between the two end values,
                    ' ends included.
                    If (a1 * a2) <= 0.0! Then
                        kvx = kvx + 1
                        Ksnum(kvx) = iside
                        dz = Math.Abs(Zdumy(iside) - Zdumy(ks1))
                        ' Example: ends 5 and 15 with level 10 give a1 = 5, dz = 10, fz = 0.5, so
                        ' the crossing is the midpoint of the side.
                        fz = Math.Abs(a1 / dz)
                        ' Snaps fractions within 0.0001 of 0 or 1 to the corner exactly, so the
                        ' two sides sharing a corner yield identical points that the equality
                        ' tests below can detect.
                        If fz < 0.0001! Then
                            fz = 0.0!
                        ElseIf Math.Abs(fz - 1.0!) < 0.0001! Then
                            fz = 1.0!
                        End If
                        xb = 1.0! - fz
                        Xside(kvx) = xb * Xbuf(iside) + fz * Xbuf(ks1)
                        Yside(kvx) = xb * Ybuf(iside) + fz * Ybuf(ks1)
                    End If
                End If
            Next iside
            If kvx > 0 Then
                Select Case kvx
                    Case 2
                        ' Two equal points mean the level only touches a corner, reported once by
                        ' each side meeting there.
                        If Xside(1) = Xside(2) And Yside(1) = Yside(2) Then
                            'nodal point
                            kvx = 1
                        End If
                    ' Three crossings: the level passes through a corner and cuts the opposite
                    ' side.
                    Case 3
                        Call CP3Prep()
                End Select
                ' First level with crossings: only the region below this level can be filled here.
                If ksb2 = 0 Then
                    ' the first contouring range
                    Select Case kvx

                        ' A single point is drawn as a zero-length line.
                        Case 1
                            'nodal point
                            gr.DrawLine(colorx, Xside(1), Yside(1), Xside(1), Yside(1))
                            ' ZvalueCheck reports whether the other corners are below the touched
                            ' corner; if so the whole triangle lies below the level and is filled
                            ' in its color.
                            If Kcolorfill > 0 Then
                                Call ZvalueCheck(icc)
                                If icc > 0 Then
                                    Call TriAngleE(gr, color1)
                                End If
                            End If
                        Case 2
                            ' With part of the triangle below the legend minimum, only the line is
                            ' drawn.
                            If icn > 0 Then
                                'Beneath Zmin
                                gr.DrawLine(colorx, Xside(1), Yside(1), Xside(2), Yside(2))
                            Else
                                ks1 = Ksnum(1)
                                ks2 = Ksnum(2)
                                Call CrossNode(ks1, ks2, kc)
                                ' If the shared corner kc is above the level, the low part is the
                                ' quadrilateral of the two crossings and the other two corners;
                                ' otherwise it is the triangle at kc.
                                If Zdumy(kc) > Zstd(idiv) Then
                                    QuadRangle2(gr, ks1, ks2, kc, color1)
                                Else
                                    Call TriAngle(gr, kc, color1)
                                End If
                            End If
                        Case 3
                            If icn > 0 Then
                                icd = 0
                            Else
                                icd = 1
                            End If
                            ' icd here is 1 unless part lies below the legend minimum, and decides
                            ' whether CP3Treat fills.
                            Call CP3Treat(gr, idiv, color1, icd)
                            ' CP3Treat left two crossings, so later code treats this level as a
                            ' segment.
                            kvx = 2
                    End Select
                Else
                    ' istd is the crossing count saved for the previous level.
                    Select Case istd
                        Case 1
                            Select Case kvx
                                Case 1
                                    ' Both the previous and the current level touch only corners,
                                    ' so the whole triangle lies between them and is filled.
                                    gr.DrawLine(colorx, Xside(1), Yside(1), Xside(1), Yside(1))
                                    If Kcolorfill > 0 Then
                                        Call TriAngleE(gr, color1)
                                    End If
                                Case 2
                                    ' kss1 is the corner the previous level touched.
                                    For j = 1 To 3
                                        If Xsideb(1) = Xbuf(j) And Ysideb(1) = Ybuf(j) Then
                                            kss1 = j
                                            Exit For
                                        End If
                                    Next j
                                    ks1 = Ksnum(1)
                                    ks2 = Ksnum(2)
                                    Call CrossNode(ks1, ks2, kc)
                                    ' If that corner is the one shared by the current crossed
                                    ' sides, the band is the triangle at that corner; otherwise
                                    ' the quadrilateral on the far side.
                                    If kss1 = kc Then
                                        Call TriAngle(gr, kc, color1)
                                    Else
                                        Call QuadRangle2(gr, ks1, ks2, kc, color1)
                                    End If
                                Case 3
                                    Call CP3Treat(gr, idiv, color1, Kcolorfill)
                                    kvx = 2
                            End Select
                        Case 2
                            Select Case kvx
                                ' kc is the corner the current level touches, and kss1 the corner
                                ' shared by the previous level's crossed sides.
                                Case 1
                                    For j = 1 To 3
                                        If Xside(1) = Xbuf(j) And Yside(1) = Ybuf(j) Then
                                            kc = j
                                            Exit For
                                        End If
                                    Next j
                                    ks1 = Ksnumb(1)
                                    ks2 = Ksnumb(2)
                                    Call CrossNode(ks1, ks2, kss1)
                                    ' Same corner: triangle from the previous crossings to it;
                                    ' different corner: quadrilateral from the previous crossings
                                    ' to the far ends of their sides.
                                    If kc = kss1 Then
                                        Call TriAngle2(gr, kc, color1)
                                    Else
                                        Call QuadRangle3(gr, ks1, ks2, kss1, color1)
                                    End If
                                Case 2
                                    ' Both levels cut the same two sides, so the band is the strip
                                    ' between the two segments; otherwise they share one side and
                                    ' the band is a five-sided region.
                                    If Ksnum(1) = Ksnumb(1) And Ksnum(2) = Ksnumb(2) Then
                                        Call QuadRangle(gr, color1)
                                        Exit Select
                                    Else
                                        Call Pentagon(gr, color1)
                                    End If
                                Case 3
                                    ' Fills between the previous segment and the current
                                    ' corner-and-side cut, and reduces the current crossings to
                                    ' two.
                                    Call QuadRangle4(gr, color1)
                                    kvx = 2
                            End Select
                    End Select
                End If
                ' After the last level, with fill on, the region above it is painted in the next
                ' color, unless it reaches past the legend maximum.
                If idiv = kend And Kcolorfill > 0 Then
                    If kvx > 0 And icmax = 0 Then
                        ' Example: last level 2 of 5 paints with color index of level 3; at the
                        ' top level the color stays at ndiv.
                        If idiv < ndiv Then
                            ist = idiv + 1
                        Else
                            ist = ndiv
                        End If
                        Call ColorSet(Kstd(ist), color1)
                        Call LastTreat(gr, kvx, idiv, color1)
                    End If
                Else
                    ' Saves this level's crossings as the previous level for the next iteration.
                    ksb2 = 1
                    For i = 1 To kvx
                        Ksnumb(i) = Ksnum(i)
                        Xsideb(i) = Xside(i)
                        Ysideb(i) = Yside(i)
                    Next i
                    istd = kvx
                End If
            Else
                ' No crossing and a single level to process: the whole triangle lies inside one
                ' band and is filled with the color of the level above it. Example: values 5..8
                ' between levels 0 and 10 give kstart = kend = 0 and color index of level 1.
                If kstart = kend And Kcolorfill > 0 Then
                    If kstart < ndiv Then
                        ien = kstart + 1
                    Else
                        ien = ndiv
                    End If
                    Call ColorSet(Kstd(ien), color1)
                    Xdraw(1) = Xbuf(1)
                    Xdraw(2) = Xbuf(2)
                    Xdraw(3) = Xbuf(3)
                    Ydraw(1) = Ybuf(1)
                    Ydraw(2) = Ybuf(2)
                    Ydraw(3) = Ybuf(3)
                    PaintExe(gr, 3, color1, 0)
                End If
            End If
            colorx.Dispose()
        Next idiv
    End Sub
    ''' <summary>
    ''' Draws a fresh image into PicImage, shows it in the picture box, and resets zoom and pan to 1
    ''' and 0. Setting InitFlag to 2 afterwards makes later draws skip the full initialization until
    ''' a handler clears it.
    ''' </summary>
    Private Sub InitDrawExe()
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        DrawExecute(gr)
        DrawRatio = 1.0!
        InitFlag = 2
        Xmove = 0.0!
        Ymove = 0.0!
        gr.Dispose()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Draws the legend for ndiv+1 levels from z1 to z2 and then every sorted face. Each 8-point
    ''' face is split into 8 triangles fanned around a centre value, each triangle goes to ElemDraw,
    ''' and the face edges are drawn last in black.
    ''' </summary>
    Private Sub IsoDraw(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal ndiv As Integer, ByVal z1 As Single, ByVal z2 As Single)

        Dim cntr, i, ie, ieo, ix, j, jx, kflag, ict, isw, icl As Integer
        Dim kpnum, nside, kpst, kpend As Integer
        Dim kpmax, kpmin As Single
        Dim xc, dzst, xcend, xr, xstd, xd, yd, zaxis As Single
        Dim xdr, ydr As Single
        Dim str1 As String
        Dim color1 As Color
        Dim font1 As New Font("ＭＳ ゴシック", 9.0!)

        ' Only face type 0 sets kpnum (8 points: odd entries corners, even entries mid-side
        ' points) and nside (4 edges).
        If KindElem = 0 Then
            kpnum = 8
            nside = 4
        End If
        ' Example: z1 0, z2 100, ndiv 10 give levels 0, 10, ..., 100.
        dzst = (z2 - z1) / ndiv
        ' Legend swatches span Xupper+35 to Xupper+75 and value text starts 5 px to their right;
        ' the right margin set by DrawAreaSet leaves room for both.
        xc = Xupper + 35.0!
        xcend = xc + 40.0!
        xr = xcend + 5.0!
        ' Each band is 20 px tall, or 1 px when there are more than 20 divisions; the legend
        ' starts at the bottom, Ylower + jx*ndiv, and moves up.
        jx = 20
        If ndiv > 20 Then jx = 1
        xd = 4.0!
        yd = Ylower + jx * ndiv
        For i = 0 To ndiv
            If i < ndiv Then
                xstd = z1 + dzst * i
            Else
                ' The top level is set to z2 exactly rather than summed, so rounding cannot leave
                ' it slightly off.
                xstd = z2
            End If
            Zstd(i) = xstd
            ' Spreads levels evenly over the 0..511 ramp. Example: ndiv 10, i 3 gives CInt(153.3)
            ' = 153, which ColorSet turns into (0, 124, 205).
            Kstd(i) = CInt(511 * i / ndiv)
            Call ColorSet(Kstd(i), color1)
            Dim colorx As New Pen(color1)


            If i = 0 Then
                gr.DrawLine(colorx, xc, yd, xcend, yd)
            Else
                yd = yd - jx
                ' The band between this level's y and the previous one (kept in ydr) is filled in
                ' this level's color, matching the below-the-level rule of ElemDraw.
                If Kcolorfill > 0 Then
                    Xdraw(1) = xc
                    Xdraw(2) = xcend
                    Xdraw(3) = xcend
                    Xdraw(4) = xc
                    Ydraw(1) = yd
                    Ydraw(2) = yd
                    Ydraw(3) = ydr
                    Ydraw(4) = ydr
                    PaintExe(gr, 4, color1, 0)
                Else
                    gr.DrawLine(colorx, xc, yd, xcend, yd)
                End If
            End If
            ' With many divisions only levels 0, 64, 128, 192 and 256 get a text label.
            If ndiv < 21 Or i = 0 Or i = 64 Or i = 128 Or i = 192 Or i = 256 Then
                str1 = Str(xstd)
                ' Text is raised 4 px so it lines up with the swatch edge.
                ydr = yd - xd
                gr.DrawString(str1, font1, Brushes.Black, xr, ydr)
            End If
            ' ydr keeps this level's y for the next band's lower edge.
            ydr = yd
        Next i
        ' Faces are visited in the order set by SurfSort, each later face painting over earlier
        ' ones.
        For cntr = 1 To NSdraw
            ie = KEorder(cntr)
            isw = 0
            ' For these quantities an element whose material has 0 in DataMat column 2 is drawn
            ' with all values 0.
            If KindField = 3 And Kvalue > 9 Then
                ict = NumMat(ie)
                If DataMat(ict, 2) = 0.0! Then isw = -1
            End If
            ieo = KSorder(cntr)
            If KindElem = 0 Then SurfaceSet(ie, ieo, KsurfPoint)
            xd = 0.0!
            yd = 0.0!
            zaxis = 0.0!
            ' Centre value of the 8-point face: -0.25 times the corner values plus 0.5 times the
            ' mid-side values. Example: all eight values 1 give -1 + 2 = 1. The same weights give
            ' the centre's screen position.
            For j = 1 To kpnum
                i = j Mod 2
                If i > 0 Then
                    If KindElem = 0 Then xc = -0.25!
                Else
                    If KindElem = 0 Then xc = 0.5!
                End If
                ix = KsurfPoint(j)
                xdr = Xscreen(ix)
                ydr = Yscreen(ix)
                xd = xd + xc * xdr
                yd = yd + xc * ydr
                zaxis = zaxis + xc * Tu(ix)
                ' With fill off the face outline is collected in pixels so the face can be painted
                ' white first, hiding what lies behind it.
                If Kcolorfill = 0 Then
                    XYCalc(xdr, ydr)
                    Xdraw(j) = xdr
                    Ydraw(j) = ydr
                End If
                If j = 1 Then
                    kpmin = Tu(ix)
                    kpmax = kpmin
                Else
                    If Tu(ix) < kpmin Then
                        kpmin = Tu(ix)
                    ElseIf Tu(ix) > kpmax Then
                        kpmax = Tu(ix)
                    End If
                End If
            Next j
            ' Index 0 of the screen and value arrays holds the centre for this face.
            Xscreen(0) = xd
            Yscreen(0) = yd
            ' Keeps the centre value within the face's own range so the weighted sum cannot create
            ' a false extreme.
            If zaxis < kpmin Then
                zaxis = kpmin
            ElseIf zaxis > kpmax Then
                zaxis = kpmax
            End If
            Tu(0) = zaxis
            If Kcolorfill = 0 Then PaintExe(gr, kpnum, Color.White, 0)
            ' Triangle j joins boundary point j, the next point (wrapping to 1) and KsurfPoint(0).
            For j = 1 To kpnum
                Knum(1) = KsurfPoint(j)
                If j < kpnum Then
                    Knum(2) = KsurfPoint(j + 1)
                Else
                    Knum(2) = KsurfPoint(1)
                End If
                Knum(3) = KsurfPoint(0)
                TriAngleSet(isw)
                ' kpmax/kpmin are reused for the triangle's own range, which DivSet needs.
                LimitValue(kpmax, kpmin)
                DivSet(kpst, kpend, ndiv, kpmax, kpmin)
                If kpst >= 0 Then
                    ' Corners are converted to pixels once here, since ElemDraw works in pixels.
                    For i = 1 To 3
                        xdr = Xdumy(i)
                        ydr = Ydumy(i)
                        XYCalc(xdr, ydr)
                        Xbuf(i) = xdr
                        Ybuf(i) = ydr
                    Next i
                    Call ElemDraw(gr, kpst, kpend, ndiv, kpmax, kpmin)
                End If
            Next j
            ' Each edge is drawn as two segments, corner to mid-side point to next corner; edges
            ' flagged in KinnerLine are skipped when KcomSide is 0.
            For j = 1 To nside
                kflag = KSideLine(ie, ieo, j)
                icl = 1
                If KcomSide = 0 AndAlso KinnerLine(kflag) <> 0 Then icl = 0
                If icl > 0 Then
                    ix = 2 * j - 1
                    jx = KsurfPoint(ix)
                    xdr = Xscreen(jx)
                    ydr = Yscreen(jx)
                    XYCalc(xdr, ydr)
                    For i = 1 To 2
                        ix = ix + 1
                        If ix > kpnum Then ix = 1
                        jx = KsurfPoint(ix)
                        xr = Xscreen(jx)
                        yd = Yscreen(jx)
                        XYCalc(xr, yd)
                        gr.DrawLine(Pens.Black, xdr, ydr, xr, yd)
                        If i = 1 Then
                            xdr = xr
                            ydr = yd
                        End If
                    Next i
                End If
            Next j
        Next cntr
    End Sub
    ''' <summary>
    ''' Fills the region above the last processed level idiv, given ic crossings of that level.
    ''' Corners strictly above it are counted in icb, the first in i1 and the second in i2.
    ''' </summary>
    Private Sub LastTreat(ByRef gr As Graphics, ByVal ic As Integer, ByVal idiv As Integer, ByVal colorx As Color)
        Dim i, icb, i1, i2 As Integer
        Dim icc, ict, iyn As Integer

        icb = 0
        For i = 1 To 3
            If Zdumy(i) > Zstd(idiv) Then
                icb = icb + 1
                If icb = 1 Then
                    i1 = i
                Else
                    i2 = i
                End If
            End If
        Next i
        ' A level touching only a corner: the filled triangle is the touch point and the two
        ' higher corners.
        If ic = 1 Then
            If icb > 0 Then
                Xdraw(1) = Xside(1)
                Xdraw(2) = Xbuf(i1)
                Xdraw(3) = Xbuf(i2)
                Ydraw(1) = Yside(1)
                Ydraw(2) = Ybuf(i1)
                Ydraw(3) = Ybuf(i2)
                PaintExe(gr, 3, colorx, 0)
            End If
        Else
            ' One higher corner gives a triangle with the two crossings; two give a quadrilateral.
            Select Case icb
                Case 1
                    Xdraw(1) = Xside(1)
                    Xdraw(2) = Xside(2)
                    Xdraw(3) = Xbuf(i1)
                    Ydraw(1) = Yside(1)
                    Ydraw(2) = Yside(2)
                    Ydraw(3) = Ybuf(i1)
                    PaintExe(gr, 3, colorx, 0)
                Case 2
                    ict = Ksnum(1)
                    ' Makes i1 the higher corner on crossing 1's side, so the polygon runs
                    ' crossing 1, crossing 2, the corner on crossing 2's side, the corner on
                    ' crossing 1's side without self-crossing.
                    Call NodeCheck(ict, i1, iyn)
                    If iyn = 0 Then
                        icc = i1
                        i1 = i2
                        i2 = icc
                    End If
                    Xdraw(1) = Xside(1)
                    Xdraw(2) = Xside(2)
                    Xdraw(3) = Xbuf(i2)
                    Xdraw(4) = Xbuf(i1)
                    Ydraw(1) = Yside(1)
                    Ydraw(2) = Yside(2)
                    Ydraw(3) = Ybuf(i2)
                    Ydraw(4) = Ybuf(i1)
                    PaintExe(gr, 4, colorx, 0)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sets zlow and zhigh to the smallest and largest of the three corner values.
    ''' </summary>
    Private Sub LimitValue(ByRef zhigh As Single, ByRef zlow As Single)
        Dim i As Integer

        For i = 1 To 3
            If i = 1 Then
                zlow = Zdumy(1)
                zhigh = Zdumy(1)
            ElseIf Zdumy(i) < zlow Then
                zlow = Zdumy(i)
            ElseIf Zdumy(i) > zhigh Then
                zhigh = Zdumy(i)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Sets kh to 1 when corner kb is an end of side ksb (side 1: corners 1-2, side 2: 2-3, side 3:
    ''' 3-1), else 0.
    ''' </summary>
    Private Sub NodeCheck(ByVal ksb As Integer, ByVal kb As Integer, ByRef kh As Integer)
        kh = 0
        Select Case ksb
            Case 1
                If kb = 1 Or kb = 2 Then
                    kh = 1
                End If
            Case 2
                If kb = 2 Or kb = 3 Then
                    kh = 1
                End If
            Case 3
                If kb = 3 Or kb = 1 Then
                    kh = 1
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns in kx the end of side ksb that is not corner kc. Example: side 3 with kc 3 gives 1.
    ''' </summary>
    Private Sub OtherNode(ByVal ksb As Integer, ByVal kc As Integer, ByRef kx As Integer)
        Select Case ksb
            Case 1
                If kc = 1 Then
                    kx = 2
                Else
                    kx = 1
                End If
            Case 2
                If kc = 2 Then
                    kx = 3
                Else
                    kx = 2
                End If
            Case 3
                If kc = 3 Then
                    kx = 1
                Else
                    kx = 3
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Copies the distance factor, height factor and material filter into the text boxes.
    ''' </summary>
    Private Sub ParamDisp()
        TextDispAll()
    End Sub
    ''' <summary>
    ''' Reads the text boxes back into the parameters before each draw.
    ''' </summary>
    Private Sub ParamInp()
        TextInputAll()
    End Sub
    ''' <summary>
    ''' Fills the five-sided band when the previous and current levels share one crossed side:
    ''' current shared-side crossing, current other crossing, corner kx, previous other crossing,
    ''' previous shared-side crossing. With fill off only the current segment is drawn.
    ''' </summary>
    Private Sub Pentagon(ByRef gr As Graphics, ByVal colorx As Color)
        Dim i, j, ks, ksb, kss, ksk, ksm, kx As Integer
        ' ksb/kss are the entries (current and previous) lying on the common side; ks/ksk are the
        ' other entries.
        For i = 1 To 2
            For j = 1 To 2
                If Ksnum(i) = Ksnumb(j) Then
                    ksb = i
                    If ksb = 1 Then
                        ks = 2
                    Else
                        ks = 1
                    End If
                    kss = j
                    If kss = 1 Then
                        ksk = 2
                    Else
                        ksk = 1
                    End If
                End If
            Next j
        Next i
        ' ksm is the corner shared by the current level's two sides, and kx the other end of its
        ' non-common side, the one corner inside the band.
        Dim ksb1 As Integer = Ksnum(ksb)
        Dim kss1 As Integer = Ksnum(ks)
        Call CrossNode(ksb1, kss1, ksm)
        Call OtherNode(kss1, ksm, kx)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(ksb)
            Xdraw(2) = Xside(ks)
            Xdraw(3) = Xbuf(kx)
            Xdraw(4) = Xsideb(ksk)
            Xdraw(5) = Xsideb(kss)
            Ydraw(1) = Yside(ksb)
            Ydraw(2) = Yside(ks)
            Ydraw(3) = Ybuf(kx)
            Ydraw(4) = Ysideb(ksk)
            Ydraw(5) = Ysideb(kss)
            PaintExe(gr, 5, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xside(ksb), Yside(ksb), Xside(ks), Yside(ks))
        End If
    End Sub
    ''' <summary>
    ''' Redraws into PicImage with the current flags and then paints it onto the control with the
    ''' present zoom and pan, so the view offset is kept.
    ''' </summary>
    Private Sub ReDrawExe()
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        DrawExecute(gr)
        gr.Dispose()
        gr = PictureBox1.CreateGraphics
        ' Scaled size of the bitmap on screen. Example: a 720 px wide image at DrawRatio 1.21 is
        ' drawn 871 px wide.
        Dim keccx As Integer = DrawRatio * PicImage.Width
        Dim keccy As Integer = DrawRatio * PicImage.Height
        gr.Clear(Color.White)
        gr.DrawImage(PicImage, Xmove, Ymove, keccx, keccy)
        gr.Dispose()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Band between two levels that cut the same two sides: current crossing 1, current crossing 2,
    ''' previous crossing 2, previous crossing 1. The equal side order kept by SideChange makes the
    ''' corners match.
    ''' </summary>
    Private Sub QuadRangle(ByRef gr As Graphics, ByVal colorx As Color)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(2)
            Xdraw(3) = Xsideb(2)
            Xdraw(4) = Xsideb(1)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(2)
            Ydraw(3) = Ysideb(2)
            Ydraw(4) = Ysideb(1)
            PaintExe(gr, 4, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
    End Sub
    ''' <summary>
    ''' Region below the current level when the corner shared by its sides is above: the two
    ''' crossings and the far ends j and i of their sides.
    ''' </summary>
    Private Sub QuadRangle2(ByRef gr As Graphics, ByVal ks1 As Integer, ByVal ks2 As Integer, ByVal kc As Integer, ByVal colorx As Color)
        Dim i, j As Integer

        If Kcolorfill > 0 Then
            OtherNode(ks1, kc, i)
            OtherNode(ks2, kc, j)
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(2)
            Xdraw(3) = Xbuf(j)
            Xdraw(4) = Xbuf(i)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(2)
            Ydraw(3) = Ybuf(j)
            Ydraw(4) = Ybuf(i)
            PaintExe(gr, 4, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
    End Sub
    ''' <summary>
    ''' Band from the previous segment down to a corner the current level only touches: far ends i
    ''' and j of the previous sides, then the previous crossings in reverse. With fill off only a
    ''' dot is drawn at the touched corner.
    ''' </summary>
    Private Sub QuadRangle3(ByRef gr As Graphics, ByVal ks1 As Integer, ByVal ks2 As Integer, ByVal kc As Integer, ByVal colorx As Color)
        Dim i, j As Integer

        If Kcolorfill > 0 Then
            OtherNode(ks1, kc, i)
            OtherNode(ks2, kc, j)
            Xdraw(1) = Xbuf(i)
            Xdraw(2) = Xbuf(j)
            Xdraw(3) = Xsideb(2)
            Xdraw(4) = Xsideb(1)
            Ydraw(1) = Ybuf(i)
            Ydraw(2) = Ybuf(j)
            Ydraw(3) = Ysideb(2)
            Ydraw(4) = Ysideb(1)
            PaintExe(gr, 4, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xside(1), Yside(1), Xside(1), Yside(1))
        End If
    End Sub
    ''' <summary>
    ''' Band between a previous two-point segment and a current corner-plus-opposite-side cut. k1
    ''' picks the previous crossing on the same side as current crossing 3, so the quadrilateral
    ''' runs corner, crossing 3, that previous crossing, the other previous crossing.
    ''' </summary>
    Private Sub QuadRangle4(ByRef gr As Graphics, ByVal colorx As Color)
        Dim i, k1, k2, ks As Integer

        If Ksnumb(1) = Ksnum(3) Then
            k1 = 1
            k2 = 2
        Else
            k1 = 2
            k2 = 1
        End If
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(3)
            Xdraw(3) = Xsideb(k1)
            Xdraw(4) = Xsideb(k2)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(3)
            Ydraw(3) = Ysideb(k1)
            Ydraw(4) = Ysideb(k2)
            PaintExe(gr, 4, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xside(1), Yside(1), Xside(3), Yside(3))
        End If
        ' The corner entry recorded on the same side as the other previous crossing is dropped,
        ' leaving two crossings for the next level.
        If Ksnumb(k2) = Ksnum(1) Then ks = 1 Else ks = 2
        For i = ks To 2
            Ksnum(i) = Ksnum(i + 1)
            Xside(i) = Xside(i + 1)
            Yside(i) = Yside(i + 1)
        Next i
        If Ksnum(1) > Ksnum(2) Then SideChange(1, 2)
    End Sub
    ''' <summary>
    ''' Finds Zmin/Zmax and their node numbers over all nodes of visible elements in k1..k2. Ties
    ''' keep the first node found; with no visible element the previous values stay.
    ''' </summary>
    Private Sub RangeCalc(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim i, ib, j, jmax, k As Integer

        ' Only element type 0, with 20 nodes per element, sets jmax.
        If KindElem = 0 Then jmax = 20
        ib = 0
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To jmax
                    k = NNelem(i, j)
                    If ib = 0 Then
                        ib = 1
                        Zmax = Tu(k)
                        Zmin = Zmax
                        Num1 = k
                        Num2 = k
                    Else
                        If Tu(k) < Zmin Then
                            Zmin = Tu(k)
                            Num1 = k
                        ElseIf Tu(k) > Zmax Then
                            Zmax = Tu(k)
                            Num2 = k
                        End If
                    End If
                Next j
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Swaps crossing entries k1 and k2 (side number and both coordinates) as one unit.
    ''' </summary>
    Private Sub SideChange(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim ix As Integer
        Dim xx, yx As Single

        ix = Ksnum(k1)
        xx = Xside(k1)
        yx = Yside(k1)
        Ksnum(k1) = Ksnum(k2)
        Xside(k1) = Xside(k2)
        Yside(k1) = Yside(k2)
        Ksnum(k2) = ix
        Xside(k2) = xx
        Yside(k2) = yx
    End Sub
    ''' <summary>
    ''' Returns the side joining corners kc and kk: 1-2 gives 1, 2-3 gives 2, 1-3 gives 3.
    ''' </summary>
    Private Sub SideNumber(ByVal kc As Integer, ByVal kk As Integer, ByRef kside As Integer)
        Dim i, j As Integer

        If kc < kk Then
            i = kc
            j = kk
        Else
            i = kk
            j = kc
        End If
        If i = 1 And j = 3 Then
            kside = 3
        Else
            kside = i
        End If
    End Sub
    ''' <summary>
    ''' Sets Knum1 (for the minimum node Num1) and Knum2 (maximum node Num2) to 1 when the node
    ''' belongs to some drawn face and no face drawn after that one covers it on screen. Faces come
    ''' in drawing order, so only later faces can hide it.
    ''' </summary>
    Private Sub SpecPointCheck()
        Dim i, j, k, kk, ieo, ix, kpmax, jx, kx As Integer

        If KindElem = 0 Then kpmax = 8
        Knum1 = 0
        Knum2 = 0
        For k = 1 To 2
            If k = 1 Then
                jx = Num1
            Else
                jx = Num2
            End If
            kx = 0
            ' kx: 0 until a face containing the node is met, 1 afterwards, -1 once a later face
            ' covers it.
            For kk = 1 To NSdraw
                ix = KEorder(kk)
                ieo = KSorder(kk)
                If KindElem = 0 Then SurfaceSet(ix, ieo, KsurfPoint)
                i = 0
                For j = 1 To kpmax
                    If jx = KsurfPoint(j) Then
                        i = 1
                        Exit For
                    End If
                Next j
                If i = 1 Then
                    If kx = 0 Then kx = 1
                Else
                    If kx = 1 Then
                        Dim x1, y1, x2, y2, x3, y3, ys, yy1 As Single
                        Dim ka, kb As Integer
                        x1 = Xscreen(KsurfPoint(1))
                        y1 = Yscreen(KsurfPoint(1))
                        x2 = Xscreen(KsurfPoint(3))
                        y2 = Yscreen(KsurfPoint(3))
                        x3 = Xscreen(KsurfPoint(5))
                        y3 = Yscreen(KsurfPoint(5))
                        ' Twice the signed area of corners 1, 3 and 5 serves as the orientation
                        ' reference; 1 percent of it is the margin.
                        ys = x1 * y2 - y1 * x2 + x2 * y3 - y2 * x3 + x3 * y1 - y3 * x1
                        yy1 = 0.01 * ys
                        x3 = Xscreen(jx)
                        y3 = Yscreen(jx)
                        ' Tests the node's screen point against the edges 1-3, 3-5, 5-7 and 7-1;
                        ' the first pass reuses corners 1 and 3 loaded above.
                        For j = 1 To kpmax - 1 Step 2
                            If j > 2 Then
                                ka = KsurfPoint(j)
                                If j < kpmax - 2 Then
                                    kb = KsurfPoint(j + 2)
                                Else
                                    kb = KsurfPoint(1)
                                End If
                                x1 = Xscreen(ka)
                                y1 = Yscreen(ka)
                                x2 = Xscreen(kb)
                                y2 = Yscreen(kb)
                            End If
                            ys = x1 * y2 - y1 * x2 + x2 * y3 - y2 * x3 + x3 * y1 - y3 * x1
                            ' A signed area below the margin for any edge means the point is
                            ' outside this face.
                            If ys < yy1 Then
                                i = -1
                                Exit For
                            End If
                        Next j
                        ' Inside every edge: the later face covers the node.
                        If i = 0 Then kx = -1
                    End If
                End If
                If kx < 0 Then Exit For
            Next kk
            If kx > 0 Then
                If k = 1 Then
                    Knum1 = 1
                Else
                    Knum2 = 1
                End If
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Draws the marker for the largest value (solid circle when visible, dotted when hidden) with
    ''' a label, and a solid circle and value label for the node picked with the right button.
    ''' Labels go above or below the point so they stay away from each other and the screen centre.
    ''' </summary>
    Private Sub SpecPointDisp(ByRef gr As Graphics)
        Dim label As String
        Dim icw, j, jb, jy, jys As Integer
        Dim kc As Integer = 1
        Dim kd As Integer = 1
        Dim kk1, w2 As Integer
        Dim rad, ik, xmp, xcen, ycen, zaxis As Single
        Dim xs As Single
        Dim ydr As Single
        Dim yd As Single
        Dim kt As Single
        Dim ps1 As New Pen(Color.Purple)
        ps1.Width = 3.0!
        kk1 = Knum2
        j = Num2
        zaxis = Zmax
        label = "最大"
        ' Screen centre of the plotted area, used to choose label placement.
        xcen = 0.5 * (XaxisMax + XaxisMin)
        ycen = 0.5 * (YaxisMax + YaxisMin)
        XYCalc(xcen, ycen)
        ' Marker radius 8 px; circles are 16 px across.
        w2 = 8.0!
        If KcontourPoint > 0 Then
            xs = Xscreen(j)
            yd = Yscreen(j)
            XYCalc(xs, yd)
            rad = 2.0! * w2
            If kk1 = 0 Then
                ps1.DashStyle = Drawing2D.DashStyle.Dot
            Else
                ps1.DashStyle = Drawing2D.DashStyle.Solid
            End If
            gr.DrawEllipse(ps1, xs - w2, yd - w2, rad, rad)
            ' A picked node equal to the maximum node is cleared so it is not marked twice.
            If KmousePoint = j Then KmousePoint = 0
        End If
        icw = 0
        If KmousePoint > 0 Then
            jb = KmousePoint
            kt = Tu(jb)
            xmp = Xscreen(jb)
            ydr = Yscreen(jb)
            XYCalc(xmp, ydr)
            ' When both markers lie within 120 px across and 60 px down of each other, their
            ' labels are placed on opposite sides.
            If KcontourPoint > 0 Then
                rad = xmp - xs
                If Math.Abs(rad) < 120.0! Then
                    ik = ydr - yd
                    If Math.Abs(ik) < 60.0! Then
                        icw = 1
                        ' Screen y grows downward: a picked point below the maximum puts the
                        ' maximum's label above (kc 1) and the picked label below (kd -1).
                        If ik = 0 Then
                            If yd < ycen Then
                                kc = 1
                                kd = -1
                            Else
                                kc = -1
                                kd = 1
                            End If
                        ElseIf ik > 0 Then
                            kc = 1
                            kd = -1
                        Else
                            kc = -1
                            kd = 1
                        End If
                    End If
                End If
            End If
        End If
        If KcontourPoint > 0 Then
            xs = xs - w2
            ' Near the right edge the label is pulled left, estimating 7 px per character.
            ' Example: a 10-character value gives Xupper - 98.
            If Xupper - xs < 121.0! Then
                jy = Len(Str(zaxis))
                rad = Xupper - 7 * (4 + jy)
                If rad < xs Then
                    xs = rad
                End If
            End If
            ' Without a conflict the label goes above a point in the upper half and below one in
            ' the lower half.
            If icw = 0 Then
                If yd < ycen Then
                    kc = 1
                Else
                    kc = -1
                End If
            End If
            If kc = 1 Then
                ' Example: a point at y 100 puts the label at 100 - 16 - 10 = 74.
                yd = yd - 2.0! * w2 - 10.0!
            Else
                yd = yd + 2.0! * w2
            End If
            label = label + Str(zaxis)
            Call DrawNodeVar(gr, label, xs, yd)
        End If

        If KmousePoint > 0 Then
            rad = 2.0! * w2
            ps1.DashStyle = Drawing2D.DashStyle.Solid
            gr.DrawEllipse(ps1, xmp - w2, ydr - w2, rad, rad)
            xmp = xmp - w2
            If Xupper - xmp < 121.0! Then
                jys = Len(Str(kt))
                rad = Xupper - 7 * jys
                If rad < xmp Then
                    xmp = rad
                End If
            End If
            If icw = 0 Then
                If ydr < ycen Then
                    kd = 1
                Else
                    kd = -1
                End If
            End If
            If kd = 1 Then
                ydr = ydr - 2.0! * w2 - 10.0!
            Else
                ydr = ydr + 2.0! * w2
            End If
            label = Str(kt)
            Call DrawNodeVar(gr, label, xmp, ydr)
        End If


    End Sub
    ''' <summary>
    ''' Writes the three parameters to their text boxes without leading spaces from Str$.
    ''' </summary>
    Private Sub TextDispAll()
        TextBox1.Text = LTrim$(Str$(DistFactor))
        TextBox2.Text = LTrim$(Str$(HFactor))
        TextBox5.Text = LTrim$(Str$(KdispMat))
    End Sub
    ''' <summary>
    ''' Reads the distance factor, height factor and material filter from the text boxes and flags a
    ''' recompute when they changed since the last draw.
    ''' </summary>
    Private Sub TextInputAll()
        Dim xr As Single
        Dim ka As Integer
        Dim xst(2) As Single
        ' On the first draw (InitFlag 0) nothing is compared, since the draw already recomputes
        ' everything.
        If InitFlag > 0 Then
            ka = KdispMat
            xst(1) = DistFactor
            xst(2) = HFactor

        End If
        ' Val returns 0 for text it cannot parse, so an empty box gives a factor of 0.
        DistFactor = Val(TextBox1.Text)
        HFactor = Val(TextBox2.Text)
        KdispMat = Val(TextBox5.Text)
        ' A filter above the number of materials is reset to 0 (all materials) and written back.
        ' Example: 5 with Nmat 3 becomes 0.
        If KdispMat > Nmat Then
            KdispMat = 0
            TextBox5.Text = LTrim$(Str$(KdispMat))
        End If

        If InitFlag > 0 Then
            ' A new material filter needs a full reinitialization, so InitFlag is cleared as well.
            If ka <> KdispMat Then
                KparamChange = 1
                InitFlag = 0
                Exit Sub

            End If

            For i = 1 To 2
                Select Case i
                    Case 1
                        xr = DistFactor
                    Case 2
                        xr = HFactor

                End Select
                ' Any factor change triggers reprojection with the eye height recomputed.
                If xr <> xst(i) Then
                    KparamChange = 1
                    Exit Sub
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Region below the level when the shared corner kc is below it: the two crossings and kc. With
    ''' fill off only the contour segment is drawn.
    ''' </summary>
    Private Sub TriAngle(ByRef gr As Graphics, ByVal kc As Integer, ByVal colorx As Color)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(1)
            Xdraw(2) = Xside(2)
            Xdraw(3) = Xbuf(kc)
            Ydraw(1) = Yside(1)
            Ydraw(2) = Yside(2)
            Ydraw(3) = Ybuf(kc)
            PaintExe(gr, 3, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
    End Sub
    ''' <summary>
    ''' Triangle from the previous level's two crossings to corner kc, which the current level
    ''' touches; with fill off only a dot is drawn at kc.
    ''' </summary>
    Private Sub TriAngle2(ByRef gr As Graphics, ByVal kc As Integer, ByVal colorx As Color)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xsideb(1)
            Xdraw(2) = Xsideb(2)
            Xdraw(3) = Xbuf(kc)
            Ydraw(1) = Ysideb(1)
            Ydraw(2) = Ysideb(2)
            Ydraw(3) = Ybuf(kc)
            PaintExe(gr, 3, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xbuf(kc), Ybuf(kc), Xbuf(kc), Ybuf(kc))
        End If
    End Sub
    ''' <summary>
    ''' Whole triangle: filled in colorx, or outlined when fill is off.
    ''' </summary>
    Private Sub TriAngleE(ByRef gr As Graphics, ByVal colorx As Color)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xbuf(1)
            Xdraw(2) = Xbuf(2)
            Xdraw(3) = Xbuf(3)
            Ydraw(1) = Ybuf(1)
            Ydraw(2) = Ybuf(2)
            Ydraw(3) = Ybuf(3)
            PaintExe(gr, 3, colorx, 0)
        Else
            Dim color1 As New Pen(colorx)
            gr.DrawLine(color1, Xbuf(1), Ybuf(1), Xbuf(2), Ybuf(2))
            gr.DrawLine(color1, Xbuf(2), Ybuf(2), Xbuf(3), Ybuf(3))
            gr.DrawLine(color1, Xbuf(3), Ybuf(3), Xbuf(1), Ybuf(1))
        End If
    End Sub
    ''' <summary>
    ''' Loads the three nodes in Knum into Xdumy, Ydumy and Zdumy; any nonzero kex gives all three
    ''' values 0.
    ''' </summary>
    Private Sub TriAngleSet(ByVal kex As Integer)
        For i = 1 To 3
            Dim km As Integer = Knum(i)
            Xdumy(i) = Xscreen(km)
            Ydumy(i) = Yscreen(km)
            If kex = 0 Then
                Zdumy(i) = Tu(km)
            Else
                Zdumy(i) = 0.0!
            End If
        Next i
    End Sub
    ''' <summary>
    ''' For a level that only touches a corner, sets icc to 1 when the other corners are below that
    ''' corner. Since the level crosses no side, both other corners lie on the same side of it, so
    ''' checking one is enough.
    ''' </summary>
    Private Sub ZvalueCheck(ByRef icc As Integer)
        Dim kb As Integer

        For i = 1 To 3
            If Xbuf(i) = Xside(1) And Ybuf(i) = Yside(1) Then
                kb = i
                Exit For
            End If
        Next i
        ' The loop tests only the first of corners 1 and 2 that is not the touched corner.
        For i = 1 To 2
            If i <> kb Then
                If Zdumy(i) < Zdumy(kb) Then
                    icc = 1
                Else
                    icc = 0
                End If
                Exit Sub
            End If
        Next i
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        PrintDocument1.Print()
        Application.DoEvents()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Resets the view: every element visible, the full element range, recentring with the 30 base
    ''' rotation, and a new history slot.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        KE1 = 1
        KE2 = Nelem
        For i = 1 To Nelem
            KdrawElem(i) = 1
        Next i
        Nstore = Nstore + 1
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 0
        KparamChange = 1
        ZRotate = 30.0!
        InitDrawExe()
    End Sub

    ''' <summary>
    ''' Redraws the current orientation with no base rotation and records a new history slot;
    ''' reprojection happens only if the text boxes changed.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        InitFlag = 2
        ZRotate = 0.0!
        Nstore = Nstore + 1
        KmouseDrag = 0
        InitDrawExe()
    End Sub
    ''' <summary>
    ''' Restores the default factors 3 and 2 and flags a recompute if they differ; the new values
    ''' take effect on the next draw.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim x1 As Single
        x1 = DistFactor
        DistFactor = 3.0!
        If x1 <> DistFactor Then
            KparamChange = 1
        End If
        x1 = HFactor
        HFactor = 2.0!
        If x1 <> HFactor Then
            KparamChange = 1
        End If
        TextDispAll()
    End Sub
    ''' <summary>
    ''' Steps back one history slot, restoring side-line mode, element range, filter, factors and
    ''' visibility, then redraws. Kbackward stays -1 during the draw so this view is not stored
    ''' again.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim i, kmd As Integer

        If Nstore > 0 Then
            Kbackward = -1
            ' The drag flag of the slot being left decides how the restored view is rebuilt.
            kmd = KMDragStore(Nstore)
            Nstore = Nstore - 1
            KcomSide = KcomStore(Nstore)
            KE1 = KE1Store(Nstore)
            KE2 = KE2Store(Nstore)
            KdispMat = KMatStore(Nstore)
            DistFactor = DistFStore(Nstore)
            HFactor = HFactStore(Nstore)
            ParamDisp()
            For i = KE1 To KE2
                KdrawElem(i) = KdrawStore(Nstore, i)
            Next i
            KmouseDrag = 0
            KindRot = 0
            ' Leaving a zoomed view rebuilds from the original data with the 30 base rotation;
            ' otherwise the current orientation is kept.
            If kmd > 0 Then
                InitFlag = 0
                ZRotate = 30.0!
            Else
                InitFlag = 2
                ZRotate = 0.0!
            End If
            KparamChange = 1
            InitDrawExe()
            Kbackward = 0
        End If
    End Sub
    ''' <summary>
    ''' Toggles between a window filling the screen's working area and a fixed 880 by 651 window,
    ''' then rebuilds the bitmap and redraws. KindRot 1 keeps this redraw out of the history.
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
            ' The picture box leaves 144 px across and 160 px down of the client area for the
            ' controls.
            PictureBox1.Size = New Size(Me.ClientSize.Width - 144, Me.ClientSize.Height - 160)
        Else
            Me.SetDesktopBounds(0, 0, 880, 651)
            PictureBox1.Size = New Size(720, 450)
        End If
        InitFlag = 2
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        ZRotate = 0.0!
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        InitDrawExe()
    End Sub

    ''' <summary>
    ''' Recentres and reapplies the 30 base rotation while keeping the current element range and
    ''' visibility; KindRot 1 keeps it out of the history.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ZRotate = 30.0!
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        InitDrawExe()
    End Sub
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim kcut As New E3DPlaneCut
        kcut.Show()
    End Sub
    ''' <summary>
    ''' Left starts a rotation gesture with Shift held or a zoom frame without it; middle starts a
    ''' pan; right picks the nearest node. Presses on the outer border pixels are ignored.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Dim kn As Integer
        Dim xpos, ypos As Single
        Select Case e.Button
            Case MouseButtons.Left
                ' Both corners start at the press point, so a release without a move measures zero
                ' and rotates nothing.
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
                            ' Marks a left press in progress; MouseMove raises it to 2 once a
                            ' frame is on screen.
                            KmouseDrag = 1
                        End If
                    End If
                End If
            Case MouseButtons.Middle
                If e.X > 0 And e.Y > 0 Then
                    If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xm0 = e.X
                        Ym0 = e.Y
                        ' A release before the preview moves pans by nothing.
                        Xm1 = Xm0
                        Ym1 = Ym0
                    End If
                End If
            Case MouseButtons.Right
                ' Node picking works only when KrearTreat is set.
                If KrearTreat > 0 Then
                    ' Converts the click to bitmap coordinates by undoing pan and zoom. Example:
                    ' e.X 300, Xmove 50, DrawRatio 1.25 give 200.
                    xpos = (e.X - Xmove) / DrawRatio
                    ypos = (e.Y - Ymove) / DrawRatio
                    Call MousePointSearch(kn, xpos, ypos)
                    KmousePoint = kn
                    ReDrawExe()
                End If
        End Select
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        PictureBox1.Select()
    End Sub
    ''' <summary>
    ''' Left drag with Shift tracks the gesture end point; without Shift it redraws the zoom frame.
    ''' Middle drag shows a live pan preview without changing Xmove/Ymove until release.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Dim i As Integer

        If e.Button = MouseButtons.Left Then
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
                            ' A frame already on screen is drawn once more to erase it before the
                            ' new one is drawn.
                            If KmouseDrag > 1 Then
                                DrawFocusRect2()
                                KmouseDrag = 1
                            End If
                            ' The frame runs from the press point, kept in Xmb and Ymb, to here.
                            Xmouse(1) = Xmb
                            Ymouse(1) = Ymb
                            Xmouse(2) = e.X
                            Ymouse(2) = e.Y
                            ' Corners are sorted so Xmouse(1), Ymouse(1) is the top-left corner.
                            If Xmouse(1) > Xmouse(2) Then
                                i = Xmouse(1)
                                Xmouse(1) = Xmouse(2)
                                Xmouse(2) = i
                            End If
                            If Ymouse(1) > Ymouse(2) Then
                                i = Ymouse(1)
                                Ymouse(1) = Ymouse(2)
                                Ymouse(2) = i
                            End If
                            XYfocus.X = Xmouse(1)
                            XYfocus.Y = Ymouse(1)
                            XYfocus.Width = Xmouse(2) - Xmouse(1)
                            XYfocus.Height = Ymouse(2) - Ymouse(1)
                            DrawFocusRect2()
                            KmouseDrag = 2
                        End If
                    End If
                End If
            End If
        ElseIf e.Button = MouseButtons.Middle Then
            ' Ignores moves of 5 px or less from the press point and from the last preview, which
            ' limits repaints.
            i = 5
            If Math.Abs(e.X - Xm0) > i Or Math.Abs(e.Y - Ym0) > i Then
                If Math.Abs(e.X - Xm1) > i Or Math.Abs(e.Y - Ym1) > i Then
                    If e.X > 0 And e.Y > 0 Then
                        If e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                            Xm1 = e.X
                            Ym1 = e.Y

                            Dim x1, y1 As Single
                            Dim keccx, keccy As Integer

                            ' The preview offset is the committed pan plus the drag so far; the
                            ' bitmap is drawn straight onto the control with the current zoom.
                            x1 = Xmove + Xm1 - Xm0
                            y1 = Ymove + Ym1 - Ym0
                            Dim gr As Graphics = PictureBox1.CreateGraphics
                            keccx = DrawRatio * PicImage.Width
                            keccy = DrawRatio * PicImage.Height
                            gr.Clear(Color.White)
                            gr.DrawImage(PicImage, x1, y1, keccx, keccy)
                            gr.Dispose()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left release with Shift turns the gesture into a model rotation; left release without Shift
    ''' offers to zoom to the framed elements; middle release commits the pan.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim i, k, n, ks, kwd, kwh, ke1b, ke2b, ke3b, kw As Integer
        Dim xs, x1, xmw, x2, y1, kymen, y2, iw, w2 As Single
        Dim itemp(4, 4) As Single
        Dim gr As Graphics = PictureBox1.CreateGraphics
        If e.Button = MouseButtons.Left Then
            If KeyShift > 0 Then
                KindRot = 1
                InitFlag = 2
                ' Gestures shorter than 50 px in both directions are ignored.
                kwd = Xmouse(2) - Xmouse(1)
                kwh = Ymouse(2) - Ymouse(1)
                If Math.Abs(kwd) > 50 Or Math.Abs(kwh) > 50 Then
                    kymen = 0.2 * PictureBox1.Width
                    xmw = 0.8 * PictureBox1.Width
                    y1 = 0.2 * PictureBox1.Height
                    y2 = 0.8 * PictureBox1.Height
                    ' Both ends in the top or bottom 20 percent give a turn from the horizontal
                    ' drag; both ends in the left or right 20 percent give a turn from the
                    ' vertical drag; anywhere else the turn is chosen by quadrant.
                    If Ymouse(1) < y1 And Ymouse(2) < y1 Or Ymouse(1) > y2 And Ymouse(2) > y2 Then
                        ' Example: a 100 px horizontal drag gives a turn of 3 * 100 / 50 = 6 about
                        ' the third axis.
                        iw = 3 * kwd / 50
                        TmatrixCalD(0.0!, 0.0!, iw, TransMat)
                        ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    ElseIf Xmouse(1) < kymen And Xmouse(2) < kymen Or (Xmouse(1) > xmw And Xmouse(2) > xmw) Then
                        iw = 3 * kwh / 50
                        TmatrixCalD(iw, 0.0!, 0.0!, TransMat)
                        ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    Else
                        ' The gesture's midpoint picks the quadrant: upper right 1, upper left 2,
                        ' lower left 3, lower right 4; RotateCalc turns that into the angle w2.
                        xs = Xmouse(1) + Xmouse(2)
                        If Ymouse(1) + Ymouse(2) < PictureBox1.Height Then
                            If xs < PictureBox1.Width Then
                                k = 2
                            Else
                                k = 1
                            End If
                        Else
                            If xs < PictureBox1.Width Then
                                k = 3
                            Else
                                k = 4
                            End If
                        End If
                        RotateCalc(k, w2)
                        If k > 0 Then
                            ' Eye elevation in degrees from eye height and viewing distance.
                            EyeAngle = Math.Atan(Eyeh / Rlenmodel) * 180.0! / 3.141593!
                            ' The turn w2 is placed between a tilt of 90 minus the elevation and
                            ' the opposite tilt, and the product is applied to the model points.
                            TmatrixCalE(90.0! - EyeAngle, 0.0!, 0.0!, TransMat)
                            TmatrixCalD(0.0!, 0.0!, w2, itemp)
                            TmatMulti(TransMat, itemp)
                            TmatrixCalE(EyeAngle - 90.0!, 0.0!, 0.0!, TransMat)
                            TmatMulti(itemp, TransMat)
                            ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        End If
                    End If
                    ' 2 keeps the eye height computed for the current view while reprojecting.
                    KparamChange = 2
                    InitDrawExe()
                    ' The end point becomes the new start, so the next gesture begins from here.
                    Xmouse(1) = Xmouse(2)
                    Ymouse(1) = Ymouse(2)
                End If
            Else
                n = 0
                KindRot = 0
                DrawFocusRect(gr) 'Erase
                x1 = Xmouse(1)
                y1 = Ymouse(1)
                x2 = Xmouse(2)
                y2 = Ymouse(2)
                kw = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")
                If kw = vbYes Then   'Result = 6
                    ' The frame is converted from display to bitmap coordinates by undoing pan and
                    ' zoom.
                    Xmouse(1) = (x1 - Xmove) / DrawRatio
                    Ymouse(1) = (y1 - Ymove) / DrawRatio
                    Xmouse(2) = (x2 - Xmove) / DrawRatio
                    Ymouse(2) = (y2 - Ymove) / DrawRatio
                    MouseCalc()
                    ke1b = KE1
                    ke2b = KE2
                    ' Backs up the element range and visibility, because ElemSearch overwrites
                    ' them even when it finds nothing.
                    Dim drawelem(Nelem) As Integer
                    For i = ke1b To ke2b
                        drawelem(i) = KdrawElem(i)
                    Next i
                    ElemSearch(KE1, KE2)
                    ' KE1 below 1 means no element lies inside the frame, so the backup is
                    ' restored.
                    If KE1 < 1 Then
                        kw = MsgBox("拡大する要素がありません！", , "操作エラー")
                        KE1 = ke1b
                        KE2 = ke2b
                        For i = ke1b To ke2b
                            KdrawElem(i) = drawelem(i)
                        Next i
                    Else
                        n = 1
                    End If
                End If
                ' A declined or empty zoom only redraws, clearing the frame's remains.
                If n = 0 Then
                    ReDrawExe()
                Else
                    ' A successful zoom gets a new history slot, is flagged as zoom-derived so the
                    ' model is not recentred, and gets a fresh bitmap.
                    Nstore = Nstore + 1
                    KmouseDrag = 1
                    InitFlag = 0
                    KparamChange = 1
                    ' The old bitmap is disposed only after InitDrawExe has put the new one into
                    ' the picture box.
                    Dim picOld As Bitmap = PicImage
                    PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                    InitDrawExe()
                    picOld.Dispose()
                End If
                ' Ends the press state so the next press starts clean.
                KmouseDrag = 0
            End If
        ElseIf e.Button = MouseButtons.Middle Then
            KindRot = 0
            ' Commits the pan; when no preview moved, Xm1 still equals Xm0 and the offset is
            ' unchanged.
            Xmove = Xmove + Xm1 - Xm0
            Ymove = Ymove + Ym1 - Ym0
        End If
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Zooms by 10 percent per wheel notch around the cursor and repaints the bitmap on the
    ''' control; nothing is re-rendered.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        If e.Delta <> 0 Then
            Dim k As Single
            Dim keccx, keccy, x1, y1 As Integer
            ' Cursor position relative to the image origin at the old scale.
            x1 = CInt(e.X - Xmove)
            y1 = CInt(e.Y - Ymove)
            Dim gr As Graphics = PictureBox1.CreateGraphics
            If e.Delta > 0 Then
                k = 1.1!
            Else
                k = 0.9!
            End If
            DrawRatio = k * DrawRatio
            ' Keeps the same bitmap point under the cursor. Example: e.X 200, Xmove 0, k 1.1 give
            ' x1 200 and Xmove = 200 - 220 = -20.
            Xmove = e.X - k * x1
            Ymove = e.Y - k * y1
            keccx = DrawRatio * PicImage.Width
            keccy = DrawRatio * PicImage.Height
            gr.Clear(Color.White)
            gr.DrawImage(PicImage, Xmove, Ymove, keccx, keccy)
            gr.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Prints the title, the value line LabBuf, both view factors and the current image at a fixed
    ''' 720 by 450 size.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim gr As Graphics = e.Graphics
        Dim label As String
        Dim font1 As New Font("ＭＳ ゴシック", 12.0!)
        Dim font2 As New Font("ＭＳ ゴシック", 10.0!)
        Dim brush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        gr.DrawString(Title, font1, brush, 20.0!, 20.0!)
        gr.DrawString(LabBuf, font2, brush, 20.0!, 40.0!)
        label = "    視点とモデルの距離倍率＝"
        label = label + Str(DistFactor)
        gr.DrawString(label, font2, brush, 20.0!, 60.0!)
        label = "    視点の高さ倍率＝"
        label = label + Str(HFactor)
        gr.DrawString(label, font2, brush, 20.0!, 80.0!)
        gr.DrawImage(PictureBox1.Image, 20, 100, 720, 450)
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' A set KE3DCut(1) means the plane-cut form changed something: it is cleared and a full
    ''' reinitialization with the 30 base rotation is done; otherwise the current view is only
    ''' redrawn.
    ''' </summary>
    Private Sub ElMa3DPos3_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If KE3DCut(1) = 0 Then
            InitFlag = 2
            ZRotate = 0.0!
        Else
            InitFlag = 0
            ZRotate = 30.0!
            KparamChange = 1
            KE3DCut(1) = 0
        End If
        ' Each activation advances the history slot before drawing.
        Nstore = Nstore + 1
        InitDrawExe()
    End Sub

    Private Sub ElMa3DPos3_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Any key release clears this flag again, which MouseDown and MouseUp read.
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then KeyShift = 1

    End Sub

    Private Sub ElMa3DPos3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Escape removes the picked node marker and redraws.
        If AscW(e.KeyChar) = Keys.Escape And KmousePoint > 0 Then
            KmousePoint = 0
            ReDrawExe()
        End If
    End Sub

    Private Sub ElMa3DPos3_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        KeyShift = 0

    End Sub

    ''' <summary>
    ''' Sizes the arrays, window and picture box, sets default factors, clears history, and draws
    ''' the first image with a full initialization.
    ''' </summary>
    Private Sub ElMa3DPos3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReDim Xmouse(2)
        ReDim Ymouse(2)
        ' Zstd and Kstd hold indices 0..NDisp, which IsoDraw fills for the legend divisions.
        ReDim Zstd(NDisp)
        ReDim Kstd(NDisp)
        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 144, Me.ClientSize.Height - 160)
        Else
            Me.SetDesktopBounds(0, 0, 880, 651)
            PictureBox1.Size = New Size(720, 450)
        End If
        Label1.Text = Title
        ' A zero distance factor means no factors were set yet, so defaults 3 and 2 are used.
        If DistFactor = 0.0! Then
            DistFactor = 3.0!
            HFactor = 2.0!
        End If
        ParamDisp()
        ' Nine history slots (0..8) by every element.
        ReDim KdrawStore(8, Nelem)
        Nstore = 0
        ' Radio button 1 hides edges flagged in KinnerLine; button 2 shows them.
        If KcomSide = 0 Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If
        KmouseDrag = 0
        InitFlag = 0
        KparamChange = 1
        KindRot = 0
        ZRotate = 30.0!
        KmousePoint = 0
        ' Plot margins depend on the picture box size set above, so they are computed after it.
        DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)


        InitDrawExe()

    End Sub
    ''' <summary>
    ''' After the first draw, enforces a minimum 880 by 651 window, rebuilds the bitmap to the new
    ''' picture box size, and redraws with zoom and pan reset.
    ''' </summary>
    Private Sub ElMa3DPos3_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        '  Size変更後処理
        If InitFlag > 0 Then
            If Me.Width < 880 Then
                Me.Width = 880
            End If
            If Me.Height < 651 Then
                Me.Height = 651
            End If
            PictureBox1.Size = New Size(Me.ClientSize.Width - 144, Me.ClientSize.Height - 160)
            InitFlag = 2
            KparamChange = 1
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
            ' Must run before DrawExecute because the plot margins come from the new box size.
            Call DrawAreaSet()
            gr.Clear(Color.White)
            DrawExecute(gr)
            DrawRatio = 1.0!
            Xmove = 0.0!
            Ymove = 0.0!
            gr.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Hides edges flagged in KinnerLine from the next draw on and saves the options.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        KcomSide = 0
        OptFileOut()
    End Sub

    ''' <summary>
    ''' Shows every edge from the next draw on and saves the options.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        KcomSide = 1
        OptFileOut()
    End Sub
    ''' <summary>
    ''' Opens the MouseShift form as a separate window.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim ElMa3DMsShift As New MouseShift()
        ElMa3DMsShift.Show()
    End Sub
End Class
