''' <summary>
''' Holds the shared state and helper routines of a 3D finite element program built on 20-node
''' hexahedral elements. It reads and writes the model data file and checks the data for errors. It
''' also evaluates shape functions and Jacobians, and builds the views that draw the model and let
''' the user pick parts of it with the mouse. Nearly every routine works on the public arrays
''' declared here rather than on parameters, so the order of calls matters. DfileInputU fills the
''' node, element, material and boundary arrays, and DataCheck validates them. Elem3DPrep sizes the
''' display arrays. The coordinates then pass through ModelTrans, CoordiChange and PerspecCalc to
''' reach screen space. InnerCheck2 or EyeCheck mark hidden faces in KSelem, SurfSort orders the
''' remaining faces back to front, and SurfaceDrawC paints them through XYCalc and PaintExe. Many
''' routines set their node or face counts only when KindElem is 0, so with any other element kind
''' their loops run zero times.
''' </summary>
Module ElMa3DCom
    '      共通定数の設定
    ''' <summary>
    ''' ＰＩの設定
    ''' </summary>
    Public Const Pai As Single = 3.14159265358979
    ''' <summary>
    ''' Two pi. The right side is worked out at compile time and then held at Single precision like
    ''' Pai.
    ''' </summary>
    Public Const Dpai As Single = Pai * 2.0
    ''' <summary>
    ''' Half pi. CompAngle returns it, with either sign, when the horizontal component is exactly
    ''' zero.
    ''' </summary>
    Public Const Hpai As Single = Pai / 2.0

    '          共通変数の設定
    Public CalcRes As String
    ''' <summary>
    ''' Folder that holds the small settings files. OptFileIn/OptFileOut, TmpFileIn/TmpFileOut and
    ''' UseFileAIn/UseFileAOut each build their path by adding a backslash and a fixed file name to
    ''' it.
    ''' </summary>
    Public DirOpen As String
    Public Fadd As String
    ''' <summary>
    ''' Data file name. DataStoreCheck shows it in its unsaved-changes prompt, and TmpFileOut saves
    ''' it as the first of two lines, with Fy as the second.
    ''' </summary>
    Public Fm As String
    Public Fy As String
    Public Title As String
    Public InitCond As Integer
    Public InOut As Integer
    Public Kcolorfill As Integer
    Public KcomSide As Integer
    Public KcontourPoint As Integer
    ''' <summary>
    ''' Nonzero means the loaded data has unsaved edits. DataStoreCheck asks before the data is
    ''' discarded and clears this flag when the user answers Yes.
    ''' </summary>
    Public KdataChange As Integer
    Public KdispENum As Integer
    Public KdispMat As Integer
    Public KdispPNum As Integer
    Public KdispSNum As Integer
    Public KDrawDatMod As Integer
    Public KE1 As Integer
    Public KE2 As Integer
    ''' <summary>
    ''' Plane-cut settings read by PlaneCutElem. Index 1 picks the axis (1 X, 2 Y, 3 Z). The sign of
    ''' index 2 picks which side of the cut is hidden.
    ''' </summary>
    Public KE3DCut(2) As Integer
    Public KfileOK As Integer
    Public Kfinish As Integer
    Public KindBatch As Integer
    Public KindBound As Integer
    Public KindBoundS As Integer
    ''' <summary>
    ''' Element kind read from the data file. Only 0, the 20-node hexahedron, sets node and face
    ''' counts in this module, and DfileInputU rejects any other value.
    ''' </summary>
    Public KindElem As Integer
    ''' <summary>
    ''' Analysis kind, 0 to 3. It decides which header lines and material blocks the file holds and
    ''' how many boundary value columns each row has. It also decides which material checks
    ''' DataCheck runs.
    ''' </summary>
    Public KindField As Integer
    Public KindPost As Integer
    Public KindSolver As Integer
    Public KMenv As Integer
    Public KmouseDchange As Integer
    Public KmouseDset As Integer
    Public KmouseElem As Integer
    Public KmousePoint As Integer
    Public KmouseSurf As Integer
    Public KnewUFileA As Integer
    Public KnumDisp As Integer
    Public KnumSb As Integer
    Public KnumSize As Integer
    ''' <summary>
    ''' Only indices 1 to 3 are used. OptFileOut writes them in that order, followed by Kscreen and
    ''' KcomSide, and OptFileIn reads them back in the same order.
    ''' </summary>
    Public Koption(3) As Integer
    Public KrearTreat As Integer
    Public Kscreen As Integer
    Public KStage As Integer
    Public Kvalue As Integer
    ''' <summary>
    ''' Number of property columns per material. DfileInputU reads it from the file. DfileOutU
    ''' overwrites it with a fixed value for each analysis kind before writing.
    ''' </summary>
    Public Mprop As Integer = 2
    Public Nall As Integer
    Public NboundP As Integer
    Public NboundPb As Integer
    Public NboundS As Integer
    Public NboundSb As Integer
    Public Ndel As Integer
    ''' <summary>
    ''' Unknowns per node. BandWidth2 multiplies the node-number spread by it. For KindField 0 to 2
    ''' it also gives the count of constraint columns in boundary rows.
    ''' </summary>
    Public Ndim As Integer = 1
    Public NDisp As Integer
    Public NDmatrix As Integer
    Public NelecP As Integer
    Public NelecPb As Integer
    Public Nelem As Integer
    Public Nflux As Integer
    Public Nfluxb As Integer
    Public Ngaus As Integer
    Public NKmax As Integer
    Public Nmat As Integer
    Public NMdivMax As Integer
    Public Npoint As Integer
    Public Nsect As Integer
    ''' <summary>
    ''' Number of faces in the KEorder/KSorder list that SurfSort builds. The drawing, picking and
    ''' pile-check routines loop over exactly this many entries.
    ''' </summary>
    Public NSdraw As Integer
    Public Nvar As Integer

    ''' <summary>
    ''' Model extents per axis, with index 1 for X, 2 for Y and 3 for Z. AxisCheck fills them from
    ''' the drawn elements. PnumImproveNew reads the spans to choose its sort order.
    ''' </summary>
    Public AxisMax(3) As Single
    Public AxisMin(3) As Single
    ''' <summary>
    ''' Per-material tables indexed 0 to NMdiv(material). BMat holds the breakpoints and Rmyu the
    ''' matching values that StateCalc interpolates. Both are sized to the largest division count,
    ''' NMdivMax.
    ''' </summary>
    Public BMat(,) As Single
    Public BoundSVal(,) As Single
    Public Carrow As Single
    Public CenterPos(3) As Single
    ''' <summary>
    ''' Vertical-to-horizontal resolution ratio set by DrawScale. XYCalc and MouseCalc take
    ''' different formulas depending on whether it is below 1, and the two must agree.
    ''' </summary>
    Public Cfix As Single
    Public Cr As String
    Public Cycle As Single
    Public DataMat(,) As Single
    Public DistFactor As Single
    ''' <summary>
    ''' Shape-function derivatives for nodes 1 to 20. ShapeFunc fills Ds, Dt and Du, the derivatives
    ''' with respect to local s, t and u. JacobElem and JacobElemC turn them into global Dx, Dy and
    ''' Dz.
    ''' </summary>
    Public Ds(20) As Double
    Public Dt(20) As Double
    Public Du(20) As Double
    Public Dx(20) As Double
    Public Dy(20) As Double
    Public Dz(20) As Double
    Public EpsCalc As Single
    Public EyeAngle As Single
    Public Eyeh As Single
    Public HFactor As Single
    ''' <summary>
    ''' One row per constrained node. Columns 1 to 4 pair a constraint flag in JdirectP with its
    ''' value in VdirectP, one pair per unknown.
    ''' </summary>
    Public JdirectP(,) As Integer
    Public JdirectS(,) As Integer
    ''' <summary>
    ''' One flag per node. PointSearch sets it to 1 when a node of a listed face lies inside the
    ''' mouse rectangle.
    ''' </summary>
    Public KAppPoint() As Integer
    ''' <summary>
    ''' One flag per element and face. ElemSearch3 sets it for faces inside the mouse rectangle, and
    ''' SurfPileCheck clears it on faces covered by a nearer face.
    ''' </summary>
    Public KAppSide(,) As Integer
    Public Kcomp() As Integer
    Public Kdel() As Integer
    ''' <summary>
    ''' A value above 0 means the element is shown and included in processing. Almost every geometry
    ''' loop skips elements whose value is 0. Several routines reset all entries to 1.
    ''' </summary>
    Public KdrawElem() As Integer
    Public KdrawElemOld() As Integer
    ''' <summary>
    ''' Set to 1 for each face that OutSideCheck finds shared by two drawn elements. ElemSearch3
    ''' ignores faces marked this way.
    ''' </summary>
    Public KEInside(,) As Integer
    Public KelecP() As Integer
    ''' <summary>
    ''' KEorder(n) and KSorder(n) give the element and face number of the n-th drawable face.
    ''' SurfSort builds and orders this list. Drawing and picking walk it from 1 to NSdraw.
    ''' </summary>
    Public KEorder() As Integer
    Public KindJdef() As Integer
    ''' <summary>
    ''' Twelve slots per element, indexed by KSideLine. InnerCheck2 sets a slot to 1 for each edge
    ''' of a face shared with a neighbour.
    ''' </summary>
    Public KinnerLine() As Integer
    ''' <summary>
    ''' Per element and face. A value of 1 marks a face shared with another element, -1 marks a face
    ''' EyeCheck found turned away from the eye, and 0 marks a face that can be drawn. SurfSort
    ''' keeps only the zero entries.
    ''' </summary>
    Public KSelem(,) As Integer
    Public KSorder() As Integer
    ''' <summary>
    ''' Column 1 holds the element number and column 2 the face number of each flux boundary. The
    ''' matching value is in Pnorm.
    ''' </summary>
    Public KsurfFlux(,) As Integer
    ''' <summary>
    ''' Scratch buffer for the eight node numbers of the current face, overwritten by each
    ''' SurfaceSet call that targets it. DistComp reads it as its reference face, so callers must
    ''' load it first.
    ''' </summary>
    Public KsurfPoint(8) As Integer
    Public NMdiv() As Integer
    ''' <summary>
    ''' Node numbers of each element in positions 1 to 20. Positions 1, 3, 5, 7, 13, 15, 17 and 19
    ''' are corners. The rest are mid-side nodes.
    ''' </summary>
    Public NNelem(,) As Integer
    Public NPrefer() As Integer
    Public NrestP() As Integer
    ''' <summary>
    ''' Column 1 holds the element number and column 2 the face number of each face constraint.
    ''' Their flags and values are in JdirectS/VdirectS.
    ''' </summary>
    Public NrestS(,) As Integer
    Public NoRestP() As Integer
    Public NoRestS(,) As Integer
    Public NumMat() As Integer
    ''' <summary>
    ''' Gauss positions and weights in indices 1 to 3, filled by GausSet.
    ''' </summary>
    Public PosGaus(3) As Single
    Public Pnorm() As Single
    Public PostFile As String
    Public PostMat As String
    Public QelecP() As Single
    Public Rlenmax As Single
    Public Rlenmodel As Single
    ''' <summary>
    ''' RJmat is the 3x3 Jacobian. RinvJ holds its adjugate, the cofactors transposed, not yet
    ''' divided by the determinant. JacobElem and JacobElemC do that division when they form the
    ''' global derivatives.
    ''' </summary>
    Public RinvJ(3, 3) As Double
    Public RJmat(3, 3) As Double
    Public Rmyu(,) As Single
    Public RatioSim As Single
    ''' <summary>
    ''' Values of the 20 shape functions at the last point passed to ShapeFunc.
    ''' </summary>
    Public Shape(20) As Double
    Public TE() As Double
    Public TEA(20) As Double
    ''' <summary>
    ''' XG, YG, ZG and TGA hold values interpolated at Gauss points and are indexed by Gauss point
    ''' number. The size of 27 allows a 3x3x3 rule.
    ''' </summary>
    Public TGA(27) As Double
    ''' <summary>
    ''' Start time recorded by TimCal when it is called with ktim of 0 or less.
    ''' </summary>
    Public Timst As Date
    ''' <summary>
    ''' 4x4 homogeneous transform. Rows 1 to 3 hold the rotation and, in column 4, the translation.
    ''' TmatrixCalA builds it and ModelTrans applies it.
    ''' </summary>
    Public TransMat(4, 4) As Single
    ''' <summary>
    ''' Coefficient table of 20 rows by 27 columns filled by TrSet.
    ''' </summary>
    Public Tr(20, 27) As Single
    Public Tu() As Single
    ''' <summary>
    ''' Index 0 holds a file name waiting to be added. Indices 1 to 6 hold the recent-file list,
    ''' most recent first.
    ''' </summary>
    Public UFileA(6) As String
    Public VdirectP(,) As Single
    Public VdispMax As Single
    Public VdispMin As Single
    ''' <summary>
    ''' Plane-cut values for PlaneCutElem. Index 1 is the cut position and index 2 is an offset
    ''' subtracted or added according to KE3DCut(2).
    ''' </summary>
    Public VE3DCut(2) As Single
    Public VdirectS(,) As Single
    Public WeightG(3) As Single
    Public XG(27) As Double
    ''' <summary>
    ''' Pixel polygon vertices, indices 1 to 8, that SurfaceDrawC fills before calling PaintExe.
    ''' </summary>
    Public Xdraw(8) As Single
    Public Xlower As Single
    Public Xupper As Single
    Public XRotate As Single
    Public XYscale As Single
    Public XaxisMax As Single
    Public XaxisMin As Single
    ''' <summary>
    ''' Node coordinates as read from the file. CoordiChange copies Xmodel, Ymodel and Zmodel into
    ''' Xview, Yview and Zview. PerspecCalc projects those into Xscreen/Yscreen, and XYCalc turns
    ''' screen values into pixels.
    ''' </summary>
    Public Xdata() As Single
    Public Xmodel() As Single
    Public Xscreen() As Single
    Public Xview() As Single
    ''' <summary>
    ''' Coordinates of the 20 nodes of the current element. JacobElem, JacobElem2, JacobElemC and
    ''' Surf2Vector read them.
    ''' </summary>
    Public XE(20) As Single
    Public YG(27) As Double
    Public Ydraw(8) As Single
    Public Ylower As Single
    Public Yupper As Single
    Public YRotate As Single
    Public YaxisMax As Single
    Public YaxisMin As Single
    Public Ydata() As Single
    Public Ymodel() As Single
    Public Yscreen() As Single
    Public Yview() As Single
    Public YE(20) As Single
    Public ZG(27) As Double
    Public ZRotate As Single
    Public Zview() As Single
    Public Zdata() As Single
    Public ZE(20) As Single
    ''' <summary>
    ''' The two corners of the mouse rectangle. They are in pixels for DrawFocusRect. MouseCalc
    ''' converts them in place to drawing coordinates.
    ''' </summary>
    Public Xmouse(2) As Single
    Public Ymouse(2) As Single
    Public Zmodel() As Single
    '
    ' *****  ３角形の面積を求めて値の符号で判定する。
    '
    Public Sub AreaCalc(ByRef area As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal xb As Single, ByVal yb As Single)
        ' Gives twice the signed area of the triangle (x1,y1), (x2,y2), (xb,yb), which is positive
        ' when the points run counterclockwise. Example: (0,0), (1,0), (0,1) gives 0 + (1·1 − 0·0)
        ' + 0 = 1.
        area = x1 * y2 - y1 * x2 + x2 * yb - y2 * xb + xb * y1 - yb * x1
    End Sub
    '
    ' *****  閉じた多角形内のチェック
    '
    Public Sub AreaCheck(ByRef kh As Integer, ByVal nmax As Integer, ByVal epsA As Single, ByRef xbuf() As Single, ByRef xbuf2() As Single, ByRef ybuf() As Single, ByRef ybuf2() As Single)

        ' Reports kh = 1 when any vertex of the first polygon (xbuf, ybuf) lies strictly inside
        ' the second polygon (xbuf2, ybuf2). A point counts as inside only when its triangle with
        ' every edge of the second polygon has area of at least epsA, so that polygon must be
        ' convex with its vertices ordered to make those areas positive.
        Dim kc, i, j, k As Integer
        Dim xb, yb, area, x1, y1, x2, y2 As Single

        ' kh stays 0 when no vertex passes, including when nmax is 0.
        kh = 0

        For i = 1 To nmax
            xb = xbuf(i) : yb = ybuf(i)
            ' Starts with the last vertex so that the first pass tests the closing edge from
            ' vertex nmax to vertex 1.
            x1 = xbuf2(nmax) : y1 = ybuf2(nmax)
            kc = 0
            For j = 1 To nmax
                x2 = xbuf2(j) : y2 = ybuf2(j)
                AreaCalc(area, x1, y1, x2, y2, xb, yb)
                ' One edge with the point on its outer side, or within tolerance of the edge line,
                ' is enough to reject the point. The remaining edges are skipped.
                If area < epsA Then
                    kc = 1
                    Exit For
                End If
                x1 = x2 : y1 = y2

            Next

            ' The point passed every edge test. The overlap is proven, so there is no need to test
            ' the other vertices.
            If kc = 0 Then
                kh = 1
                Exit Sub
            End If

        Next

    End Sub
    '
    ' *****  Xdata,Ydata,Zdataの最大値、最小値を求める
    '
    Public Sub AxisCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmax As Single)

        ' Finds the X, Y and Z minimum and maximum over all nodes of drawn elements numbered k1 to
        ' k2, storing them in AxisMin/AxisMax. It returns the largest of the three spans in
        ' rlenmax.
        Dim i, j, k, l, kp, nc As Integer
        Dim rs As Single

        ' nc is set only for hexahedra. With any other element kind it stays 0 and no node is
        ' examined.
        If KindElem = 0 Then nc = 20

        ' j flags the first node seen, which seeds both the minimum and the maximum. If no element
        ' in range is drawn, AxisMin and AxisMax keep their previous contents.
        j = 0

        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For k = 1 To nc
                    kp = NNelem(i, k)
                    If j = 0 Then
                        j = 1
                        AxisMin(1) = Xdata(kp)
                        AxisMin(2) = Ydata(kp)
                        AxisMin(3) = Zdata(kp)
                        For l = 1 To 3
                            AxisMax(l) = AxisMin(l)
                        Next
                    Else
                        For l = 1 To 3
                            Select Case l
                                Case 1
                                    rs = Xdata(kp)
                                Case 2
                                    rs = Ydata(kp)
                                Case 3
                                    rs = Zdata(kp)
                            End Select

                            ' After seeding, a value cannot be both below the minimum and above
                            ' the maximum, so the ElseIf misses nothing.
                            If rs < AxisMin(l) Then
                                AxisMin(l) = rs
                            ElseIf rs > AxisMax(l) Then
                                AxisMax(l) = rs
                            End If
                        Next
                    End If
                Next
            End If

        Next

        ' Example: X from 0 to 10, Y from −2 to 3 and Z from 0 to 4 give spans of 10, 5 and 4, so
        ' rlenmax is 10.
        rlenmax = AxisMax(1) - AxisMin(1)
        For j = 2 To 3
            rs = AxisMax(j) - AxisMin(j)
            If rs > rlenmax Then rlenmax = rs
        Next

    End Sub
    '
    ' *****  Xscreen,Yscreenの最大値、最小値を求める
    '
    Public Sub AxisCheck2(ByVal k1 As Integer, ByVal k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single)

        ' Does what AxisCheck does, but for projected Xscreen/Yscreen, returning the limits
        ' through its arguments. When nothing in k1..k2 is drawn the outputs are left as the
        ' caller passed them.
        Dim i, j, k, kp, nc As Integer

        If KindElem = 0 Then nc = 20

        j = 0

        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For k = 1 To nc
                    kp = NNelem(i, k)
                    If j = 0 Then
                        j = 1
                        xmin = Xscreen(kp) : xmax = xmin
                        ymin = Yscreen(kp) : ymax = ymin
                    Else
                        If Xscreen(kp) < xmin Then
                            xmin = Xscreen(kp)
                        ElseIf Xscreen(kp) > xmax Then
                            xmax = Xscreen(kp)
                        End If

                        If Yscreen(kp) < ymin Then
                            ymin = Yscreen(kp)
                        ElseIf Yscreen(kp) > ymax Then
                            ymax = Yscreen(kp)
                        End If
                    End If
                Next
            End If

        Next

    End Sub
    '
    ' *****  axmin,axmaxの最大値、最小値をXmodel,Ymodel,Zmodelとみなし求める
    '
    Public Sub AxisCheckM(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmax As Single, ByRef axmax() As Single, ByRef axmin() As Single)

        ' Does what AxisCheck does over Xmodel, Ymodel and Zmodel, writing into the caller's
        ' axmin/axmax (indices 1 to 3) instead of the shared AxisMin/AxisMax.
        Dim i, j, k, l, kp, nc As Integer
        Dim rs As Single

        If KindElem = 0 Then nc = 20

        j = 0

        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For k = 1 To nc
                    kp = NNelem(i, k)
                    If j = 0 Then
                        j = 1
                        axmin(1) = Xmodel(kp)
                        axmin(2) = Ymodel(kp)
                        axmin(3) = Zmodel(kp)
                        For l = 1 To 3
                            axmax(l) = axmin(l)
                        Next
                    Else
                        For l = 1 To 3
                            Select Case l
                                Case 1
                                    rs = Xmodel(kp)
                                Case 2
                                    rs = Ymodel(kp)
                                Case 3
                                    rs = Zmodel(kp)
                            End Select

                            If rs < axmin(l) Then
                                axmin(l) = rs
                            ElseIf rs > axmax(l) Then
                                axmax(l) = rs
                            End If
                        Next
                    End If
                Next
            End If

        Next

        rlenmax = axmax(1) - axmin(1)
        For j = 2 To 3
            rs = axmax(j) - axmin(j)
            If rs > rlenmax Then rlenmax = rs
        Next

    End Sub
    '
    ' *****  誤差範囲内での座標軸指定
    '
    Public Sub AxisCheckSet(ByVal np As Integer, ByRef xrange() As Single, ByRef yrange() As Single, ByRef xdb() As Single, ByRef ydb() As Single)

        ' Computes the bounding box of points 1 to np, with index 1 holding the minimum and index
        ' 2 the maximum. With np of 0 the ranges are not touched. SurfPileCheck uses it on the
        ' eight screen points of a face.
        Dim i As Integer

        For i = 1 To np
            If i = 1 Then
                xrange(1) = xdb(1) : xrange(2) = xdb(1)
                yrange(1) = ydb(1) : yrange(2) = ydb(1)
            Else
                If xdb(i) < xrange(1) Then
                    xrange(1) = xdb(i)
                ElseIf xdb(i) > xrange(2) Then
                    xrange(2) = xdb(i)
                End If
                If ydb(i) < yrange(1) Then
                    yrange(1) = ydb(i)
                ElseIf ydb(i) > yrange(2) Then
                    yrange(2) = ydb(i)
                End If

            End If
        Next

    End Sub
    '
    ' *****  座標軸の最大、最小値の微小値を削る
    '
    Public Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)


        ' Copies the node coordinates into xbuf, ybuf and zbuf and rounds each nonzero copy to a
        ' precision tied to the model size. Xdata, Ydata and Zdata are not changed.
        Dim i, j, kn, nb, krb, nbb As Integer
        Dim zb, rlenmax As Single

        ' Marks every element as drawn so that AxisCheck measures the whole model. Any earlier
        ' display selection in KdrawElem is replaced.
        ReDim KdrawElem(Nelem)
        For i = 1 To Nelem
            KdrawElem(i) = 1
        Next

        AxisCheck(1, Nelem, rlenmax)

        ' The rounding step is 2e-5 of the largest model span. Example: a span of 100 gives zb =
        ' 0.002.
        zb = rlenmax * 0.00002

        nbb = 0

        nb = Int(zb)

        ' For zb of at least 1, divide by 10 until it rounds below 10. nbb then counts the powers
        ' of ten to round to (krb = 0). Example: zb = 20 gives nbb = 1, so coordinates round to
        ' tens.
        If nb > 0 Then
            krb = 0
            Do
                If CInt(zb) >= 10 Then
                    nbb = nbb + 1
                    zb *= 0.1

                Else
                    Exit Do
                End If
            Loop
        Else
            ' For zb below 1, multiply by 10 until CInt rounds it above 0. Example: 0.002 → 0.02 →
            ' 0.2 → 2 gives nbb = 3, so coordinates round to 0.001.
            krb = 1
            Do
                If CInt(zb) > 0 Then
                    Exit Do
                Else
                    nbb = nbb + 1
                    zb *= 10
                End If

            Loop

        End If


        For i = 1 To Npoint
            xbuf(i) = Xdata(i)
            ybuf(i) = Ydata(i)
            zbuf(i) = Zdata(i)
        Next

        ' Exact zeros skip RoundTreat and keep the copied value.
        For i = 1 To Npoint
            If Xdata(i) <> 0 Then
                RoundTreat(krb, nbb, xbuf(i))
            End If
            If Ydata(i) <> 0 Then
                RoundTreat(krb, nbb, ybuf(i))
            End If
            If Zdata(i) <> 0 Then
                RoundTreat(krb, nbb, zbuf(i))
            End If
        Next

    End Sub
    '
    ' *****  NNelemのでのバンド幅チェック
    '
    Public Sub BandWidth2(ByRef mb As Integer, ByVal kcbuf() As Integer)

        ' Returns in mb the band width the numbering in kcbuf would give. That is Ndim times one
        ' more than the largest difference between the new numbers of any two nodes in the same
        ' element.
        Dim i, j, k, l, m, kp, kq, kmax, kc, nc As Integer

        If KindElem = 0 Then nc = 20

        kmax = 0

        For i = 1 To Nelem
            ' Compares every pair of the element's nodes, from 1..19 against the later ones, so
            ' the maximum spread is found whatever the node order.
            For j = 1 To nc - 1
                kp = NNelem(i, j)
                For k = j + 1 To nc
                    kq = NNelem(i, k)
                    kc = System.Math.Abs(kcbuf(kp) - kcbuf(kq))
                    If kc > kmax Then kmax = kc
                Next
            Next
        Next

        ' Example: an element whose nodes are renumbered from 5 up to 17 gives kmax = 12. With
        ' Ndim = 3, mb = 39.
        mb = Ndim * (kmax + 1)

    End Sub
    '
    ' *****  境界データの重複チェック
    '
    Public Sub BDatDupCheck(ByRef nd As Integer)

        ' Merges repeated nodes in the node-constraint list. The first row for a node keeps its
        ' place. The nonzero flags and values of later rows for the same node are copied into it,
        ' and those later rows are removed. nd returns how many rows were removed.
        Dim i, j, k, ktemp, mprp As Integer
        Dim nrestb() As Integer
        Dim kboundb(,) As Integer
        Dim vboundb(,) As Single
        Dim ktempP() As Integer

        ReDim ktempP(NboundP)

        ' Boundary rows carry Ndim flag/value pairs for KindField 0 to 2 and four pairs for
        ' KindField 3.
        If KindField < 3 Then
            mprp = Ndim
        Else
            mprp = 4
        End If


        nd = 0
        For i = 1 To NboundP - 1
            ' Rows already marked as duplicates are never used as a base, so three rows for one
            ' node count as two removals, not three. With NboundP of 1 or less the loop does not
            ' run.
            If ktempP(i) = 0 Then
                For j = i + 1 To NboundP
                    If NrestP(i) = NrestP(j) Then
                        nd += 1
                        ktempP(j) = -1
                        For k = 1 To mprp
                            ' An Integer used as a condition is True when nonzero. Any constraint
                            ' flag set in the later row replaces the earlier flag and value, so
                            ' the last row in the list wins.
                            If JdirectP(j, k) Then
                                JdirectP(i, k) = JdirectP(j, k)
                                VdirectP(i, k) = VdirectP(j, k)
                            End If
                        Next
                    End If

                Next
            End If
        Next


        If nd > 0 Then

            ' Saves all rows first, because ReDim without Preserve clears NrestP, JdirectP and
            ' VdirectP.
            ReDim nrestb(NboundP)
            ReDim kboundb(NboundP, 4)
            ReDim vboundb(NboundP, 4)
            For i = 1 To NboundP
                nrestb(i) = NrestP(i)
                For k = 1 To mprp
                    kboundb(i, k) = JdirectP(i, k)
                    vboundb(i, k) = VdirectP(i, k)
                Next
            Next

            ' Example: nodes [4, 7, 4] give nd = 1 and a compacted list [4, 7]. Row 1 carries any
            ' flags set in the third row.
            ktemp = NboundP - nd
            ReDim NrestP(ktemp)
            ReDim JdirectP(ktemp, 4)
            ReDim VdirectP(ktemp, 4)
            ktemp = 0
            For i = 1 To NboundP
                If ktempP(i) = 0 Then
                    ktemp += 1
                    NrestP(ktemp) = nrestb(i)
                    For k = 1 To mprp
                        JdirectP(ktemp, k) = kboundb(i, k)
                        VdirectP(ktemp, k) = vboundb(i, k)
                    Next
                End If
            Next
            NboundP = ktemp
            NboundPb = ktemp

        End If

    End Sub
    '
    ' *****  面境界データの重複チェック
    '
    Public Sub BSDatDupCheck(ByRef nd As Integer)

        ' Works like BDatDupCheck for face constraints, where two rows match only when both the
        ' element number and the face number are equal.
        Dim i, j, k, ktemp, mprp As Integer
        Dim nrestb(,) As Integer
        Dim kboundb(,) As Integer
        Dim vboundb(,) As Single
        Dim ktempS() As Integer

        ReDim ktempS(NboundS)

        If KindField < 3 Then
            mprp = Ndim
        Else
            mprp = 4
        End If

        nd = 0
        For i = 1 To NboundS - 1
            If ktempS(i) = 0 Then
                For j = i + 1 To NboundS
                    If NrestS(i, 1) = NrestS(j, 1) Then
                        If NrestS(i, 2) = NrestS(j, 2) Then
                            nd += 1
                            ktempS(j) = -1
                            For k = 1 To mprp
                                ' Unlike the node version, only flags above 0 are carried over to
                                ' the kept row. A negative flag in a later duplicate is dropped
                                ' with that row.
                                If JdirectS(j, k) > 0 Then
                                    JdirectS(i, k) = JdirectS(j, k)
                                    VdirectS(i, k) = VdirectS(j, k)
                                End If
                            Next
                        End If

                    End If

                Next

            End If

        Next


        If nd > 0 Then

            ReDim nrestb(NboundS, 2)
            ReDim kboundb(NboundS, 4)
            ReDim vboundb(NboundS, 4)
            For i = 1 To NboundS
                nrestb(i, 1) = NrestS(i, 1)
                nrestb(i, 2) = NrestS(i, 2)
                For k = 1 To mprp
                    kboundb(i, k) = JdirectS(i, k)
                    vboundb(i, k) = VdirectS(i, k)
                Next
            Next

            ktemp = NboundS - nd
            ReDim NrestS(ktemp, 2)
            ReDim JdirectS(ktemp, 4)
            ReDim VdirectS(ktemp, 4)
            ktemp = 0
            For i = 1 To NboundS
                If ktempS(i) = 0 Then
                    ktemp += 1
                    NrestS(ktemp, 1) = nrestb(i, 1)
                    NrestS(ktemp, 2) = nrestb(i, 2)
                    For k = 1 To mprp
                        JdirectS(ktemp, k) = kboundb(i, k)
                        VdirectS(ktemp, k) = vboundb(i, k)
                    Next
                End If
            Next
            NboundS = ktemp
            NboundSb = ktemp

        End If

    End Sub
    '
    ' *****  角度の計算
    '
    ' === 2004/08/21  六面体要素で正面と背面を誤る場合があったので、Theta = Pai + Thetaを追加
    '
    Public Sub CompAngle(ByVal b1 As Single, ByVal b2 As Single, ByRef theta As Single)

        ' Gives the direction angle of the vector (b1, b2) in the range −π/2 to 3π/2. A zero b1 is
        ' handled separately to avoid dividing by zero, and the zero vector gives 0.
        If b1 = 0.0 Then
            If b2 = 0.0 Then
                theta = 0.0
            ElseIf b2 > 0.0 Then
                theta = Hpai
            Else
                theta = -Hpai
            End If
        Else
            ' Atan only covers −π/2 to π/2, so adding π moves vectors pointing to negative b1 into
            ' the left half-plane. Example: (−1, 1) gives −π/4 + π = 3π/4.
            theta = Math.Atan(b2 / b1)
            If b1 < 0 Then theta += Pai
        End If

    End Sub
    '
    ' *****  Xmodel,Ymodel,ZmodelをXview,Yview,Zviewへ変換
    '
    Public Sub CoordiChange(ByVal rlenb As Single)

        ' Maps model axes to view axes. Model Z becomes the vertical view Y, and model Y plus
        ' rlenb becomes the view depth Z.
        Dim i As Integer

        For i = 1 To Npoint
            Xview(i) = Xmodel(i)
            Yview(i) = Zmodel(i)
            ' PerspecCalc divides by this depth, so rlenb has to keep every Zview above zero.
            Zview(i) = Ymodel(i) + rlenb
        Next


    End Sub
    Private Sub CrosPoint(ByRef alphab As Single, ByRef beta As Single, ByVal eps As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal xbufc() As Single, ByVal ybufc() As Single)

        ' Finds where segment 1 (xbuf, ybuf) crosses segment 2 (xbufc, ybufc) in 2D. alphab
        ' returns the fraction along segment 1 and beta the fraction along segment 2, each
        ' measured from the first endpoint.
        Dim a, b, ab, bb, d, db, det, x, y, z, w, xc, yc, epsb, s1, s2 As Single

        ' A value of −1 tells the caller that no crossing was found, whether the segments miss,
        ' are parallel or are too short.
        alphab = -1.0

        epsb = eps * eps

        ' (a, b) is a normal of segment 1, so the line is a·x + b·y = d. The same form is used for
        ' segment 2 with ab and bb.
        a = ybuf(2) - ybuf(1) : b = -(xbuf(2) - xbuf(1))

        s1 = Math.Sqrt(a * a + b * b)

        ab = ybufc(2) - ybufc(1) : bb = -(xbufc(2) - xbufc(1))

        s2 = Math.Sqrt(ab * ab + bb * bb)

        ' A segment shorter than eps has no reliable direction, so the routine stops with no
        ' crossing.
        If s1 < eps Or s2 < eps Then Exit Sub

        ' Case where segment 1 is horizontal and segment 2 is vertical. The crossing is simply (x
        ' of segment 2, y of segment 1), so no determinant is needed.
        If Math.Abs(a) < eps And Math.Abs(bb) < eps Then

            x = xbufc(1) : y = ybuf(1)

            b = x - xbuf(1) : bb = y - ybufc(1)

            z = b * (x - xbuf(2))

            w = bb * (y - ybufc(2))

            ' A point lies between two ends when its offsets to them have opposite signs, giving a
            ' product of 0 or less. Example: ends at x = 0 and x = 4 with the point at 1 give 1·(1
            ' − 4) = −3. epsb allows a small overshoot.
            If z < epsb And w < epsb Then
                alphab = Math.Abs(b) / s1
                beta = Math.Abs(bb) / s2

            End If

        ElseIf Math.Abs(b) < eps And Math.Abs(ab) < eps Then

            x = xbuf(1) : y = ybufc(1)

            b = y - ybuf(1) : bb = x - xbufc(1)

            z = b * (y - ybuf(2))

            w = bb * (x - xbufc(2))

            If z < epsb And w < epsb Then
                alphab = Math.Abs(b) / s1
                beta = Math.Abs(bb) / s2

            End If

        Else

            d = a * xbuf(1) + b * ybuf(1)

            db = ab * xbufc(1) + bb * ybufc(1)

            ' A determinant near zero means the lines are parallel. No crossing is reported, even
            ' when the segments overlap.
            det = a * bb - b * ab

            If Math.Abs(det) > epsb Then

                ' Cramer's rule for the two line equations gives the crossing point (x, y).
                x = (d * bb - db * b) / det

                y = (db * a - d * ab) / det

                b = x - xbuf(1)

                bb = y - ybuf(1)

                ' The point must lie within segment 1's extent in x and in y, and then within
                ' segment 2's extent.
                z = b * (x - xbuf(2))

                w = bb * (y - ybuf(2))

                If z < epsb And w < epsb Then

                    xc = x - xbufc(1)

                    yc = y - ybufc(1)

                    z = xc * (x - xbufc(2))

                    w = yc * (y - ybufc(2))

                    If z < epsb And w < epsb Then

                        ' Each fraction is the distance from that segment's first endpoint divided
                        ' by the segment length, so a crossing at the midpoint gives 0.5.
                        alphab = Math.Sqrt(b * b + bb * bb) / s1
                        beta = Math.Sqrt(xc * xc + yc * yc) / s2

                    End If

                End If

            End If

        End If

    End Sub
    '
    ' *****  データの異常チェック
    '
    Public Sub DataCheck(ByVal kdisp As Integer, ByRef num As Integer)

        ' Collects error messages in abuf(1..10). When the tenth is added it shows them all
        ' through ErrorDisp with the stop notice and returns. Otherwise, at the end, it shows any
        ' errors found, or shows a confirmation when none were found and kdisp is 1. num returns
        ' the number of errors.
        Dim ncerr As Integer
        Dim i, j, k, kb, kc, nmb, ikind As Integer
        Dim nc, nm, ns As Integer
        Dim xb, yb, zb As Single
        Dim kdbuf() As Integer
        Dim cerr As String
        Dim abuf(10) As String
        Dim cb, cc, cd As String

        ' nm is the number of faces and nc the number of nodes of a hexahedron. Face-number checks
        ' below compare against nm.
        If KindElem = 0 Then
            nm = 6 : nc = 20
        End If

        cb = "" : cc = "" : cd = "になっています！"

        num = 0

        '   解析種類のエラーチェック

        If KindField < 0 Or KindField > 3 Then
            num += 1
            ' Each message starts with "Error" followed by its number with no leading space,
            ' because LTrim removes the space Str adds.
            cerr = "Error" & LTrim(Str(num))
            abuf(num) = cerr & "  解析種類の番号が間違っています！"
        End If
        '   節点数のエラーチェック

        If Npoint < 20 Then
            num += 1
            cerr = "Error" & LTrim(Str(num))
            abuf(num) = cerr & "  節点数が不足です！"
        End If
        '   要素数のエラーチェック

        If Nelem < 1 Then
            num += 1
            cerr = "Error" & LTrim(Str(num))
            abuf(num) = cerr & "  要素数が" & Str(Nelem) & cd

        End If
        '   材料データ数のエラーチェック

        If Nmat < 1 Then
            num += 1
            cerr = "Error" & LTrim(Str(num))
            abuf(num) = cerr & "  材料データ数が" & Str(Nmat) & cd
        End If
        '   要素データのエラーチェック

        For i = 1 To Nelem
            ' Each material number must lie between 1 and Nmat, and each node number between 1 and
            ' Npoint.
            nmb = NumMat(i)
            If nmb < 1 Or nmb > Nmat Then
                num += 1
                cerr = "Error" & LTrim(Str(num))
                cerr &= "  要素番号" & Str(i) & "で"
                abuf(num) = cerr & " 材料番号が" & Str(nmb) & cd
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If

            For j = 1 To nc
                nmb = NNelem(i, j)
                If nmb < 1 Or nmb > Npoint Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  要素番号" & Str(i) & "の"
                    abuf(num) = cerr & " 節点番号" & Str(nmb) & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If

                ' Compares each node position with the later ones in the same element, so a node
                ' listed twice is reported once for each repeated pair.
                If j < nc Then
                    For k = j + 1 To nc
                        kc = NNelem(i, k)
                        If nmb = kc Then
                            num += 1
                            cerr = "Error" & LTrim(Str(num))
                            cerr &= "  要素番号" & Str(i) & "で"
                            abuf(num) = cerr & " ２つの節点番号が" & Str(nmb) & cd
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        End If
                    Next
                End If

            Next


        Next
        '   節点データのエラーチェック

        For i = 1 To Npoint - 1
            ' Only exactly equal coordinates are reported. Nodes that are merely very close pass.
            For j = i + 1 To Npoint
                xb = Xdata(i) - Xdata(j)
                yb = Ydata(i) - Ydata(j)
                zb = Zdata(i) - Zdata(j)
                If xb = 0 And yb = 0 And zb = 0 Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  節点番号" & Str(i) & "、" & Str(j) & "が"
                    abuf(num) = cerr & " 同じ座標位置" & cd
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If

            Next

        Next
        '   未使用節点のチェック

        ReDim kdbuf(Npoint)
        ' Every element's 20 node numbers are marked; a node left at 0 belongs to no element. An
        ' undefined node number was reported above and marks nothing.
        For i = 1 To Nelem
            For j = 1 To 20
                If NNelem(i, j) >= 1 And NNelem(i, j) <= Npoint Then kdbuf(NNelem(i, j)) = 1
            Next
        Next

        For i = 1 To Npoint
            If kdbuf(i) = 0 Then
                num += 1
                cerr = "Error" & LTrim(Str(num))
                abuf(num) = cerr & "  節点番号" & Str(i) & "が使われていません！"
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
        Next

        '   頂点、中間節点の使われ方異常チェック

        ReDim kdbuf(Npoint)
        ' Corner positions (odd 1–7 and 13–19) are marked first. Then any mid-side position (even
        ' 2–8, 9–12, even 14–20) holding a marked node is reported. Undefined node numbers are skipped.
        For i = 1 To Nelem
            For j = 1 To 7 Step 2
                k = NNelem(i, j)
                If k >= 1 AndAlso k <= Npoint AndAlso kdbuf(k) = 0 Then kdbuf(k) = 1
            Next
            For j = 13 To 19 Step 2
                k = NNelem(i, j)
                If k >= 1 AndAlso k <= Npoint AndAlso kdbuf(k) = 0 Then kdbuf(k) = 1
            Next

        Next

        For i = 1 To Nelem
            For j = 2 To 8 Step 2
                k = NNelem(i, j)
                If k >= 1 AndAlso k <= Npoint AndAlso kdbuf(k) > 0 Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    abuf(num) = cerr & "  節点番号" & Str(k) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
            For j = 9 To 12
                k = NNelem(i, j)
                If k >= 1 AndAlso k <= Npoint AndAlso kdbuf(k) > 0 Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    abuf(num) = cerr & "  節点番号" & Str(k) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
            For j = 14 To 20 Step 2
                k = NNelem(i, j)
                If k >= 1 AndAlso k <= Npoint AndAlso kdbuf(k) > 0 Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    abuf(num) = cerr & "  節点番号" & Str(k) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next

        Next

        ' KindField 0 and 3 need a positive first property. KindField 1 and 2 instead check their
        ' division counts and B–value tables.
        For j = 1 To Nmat
            If KindField = 0 Or KindField = 3 Then
                xb = DataMat(j, 1)
                If xb <= 0.0 Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  材料番号" & Str(j) & "で"
                    cb = Str(xb) & cd
                    Select Case KindField
                        Case 0
                            cc = " 誘電率が"
                        Case 3
                            cc = " 透磁率が"
                    End Select
                    abuf(num) = cerr & cc & cb
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
                ' For KindField 3, if the second property is nonzero then properties 3 to 5 must
                ' all be zero.
                If KindField = 3 Then
                    If DataMat(j, 2) <> 0.0 Then
                        kc = 0
                        For i = 3 To 5
                            If DataMat(j, i) <> 0.0 Then
                                kc = 1
                                Exit For
                            End If
                        Next
                        If kc = 1 Then
                            num += 1
                            cerr = "Error" & LTrim(Str(num))
                            cerr &= "  材料番号" & Str(j) & "で"
                            cerr = "電流・導電率とも0でありません！"
                            abuf(num) = cerr
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Else
                ' A negative division count is reported, and the table loop for that material then
                ' runs zero times.
                nmb = NMdiv(j)
                If nmb < 0 Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  材料番号" & Str(j) & "で"
                    abuf(num) = cerr & " 物性区分数が" & Str(nmb) & cd
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If

                For i = 0 To nmb
                    xb = Rmyu(j, i)
                    If xb <= 0.0 Then
                        num += 1
                        cerr = "Error" & LTrim(Str(num))
                        cerr &= "  材料番号" & Str(j) & "の区分" & Str(i) & "で"
                        abuf(num) = cerr & " 透磁率が" & Str(xb) & cd
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If

                    xb = BMat(j, i)
                    ' Breakpoint index 0 is exempt from the positivity check, so the table may
                    ' start at zero. Every value, including index 0, must be positive.
                    If i > 0 And xb <= 0.0 Then
                        num += 1
                        cerr = "Error" & LTrim(Str(num))
                        cerr &= "  材料番号" & Str(j) & "の区分" & Str(i) & "で"
                        abuf(num) = cerr & " 磁束密度が" & Str(xb) & cd
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If

                Next
            End If

            ' For KindField 2 and 3 with definition kind 1, the stored face number must be nonzero
            ' and no larger than nm. For KindField 2 it is property 1, and for KindField 3 it is
            ' property 3.
            If KindField > 1 Then
                If KindJdef(j) = 1 Then
                    If KindField = 2 Then
                        xb = DataMat(j, 1)
                    Else
                        xb = DataMat(j, 3)
                    End If

                    If xb = 0.0 Or xb > nm Then
                        num += 1
                        cerr = "Error" & LTrim(Str(num))
                        cerr &= "  材料番号" & Str(j) & "で"
                        cerr = "要素面番号が" & Str(xb) & cd
                        abuf(num) = cerr
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                End If
            End If


        Next

        '   固定節点のエラーチェック

        If NboundP > 0 Then
            For i = 1 To NboundP
                nmb = NrestP(i)
                If nmb < 1 Or nmb > Npoint Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  変数固定節点の固定番号" & Str(i) & "の"
                    abuf(num) = cerr & " 節点番号" & Str(nmb) & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        '   境界面のエラーチェック
        If NboundS > 0 Then
            For i = 1 To NboundS
                kc = NrestS(i, 1)
                If kc < 1 Or kc > Nelem Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  変数固定面の固定番号" & Str(i) & "で"
                    abuf(num) = cerr & " 要素番号が" & Str(kc) & cd
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If

                kc = NrestS(i, 2)
                If kc < 1 Or kc > nm Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= "  変数固定面の固定番号" & Str(i) & "で"
                    abuf(num) = cerr & " 面番号が" & Str(kc) & cd
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If

            Next


        End If

        '   表面境界異常チェック

        If Nflux > 0 Then
            ' InnerCheck2S rebuilds KSelem for the whole model so that internal faces can be
            ' recognised. The DoEvents calls around it let the window process messages during its
            ' element-pair search.
            System.Windows.Forms.Application.DoEvents()
            InnerCheck2S()
            System.Windows.Forms.Application.DoEvents()
            Select Case KindField
                Case 0
                    cb = "  電束密度境界"
                Case 1
                    cb = "  磁束密度境界"
            End Select

            For i = 1 To Nflux
                kc = KsurfFlux(i, 1)
                If kc < 1 Or kc > Nelem Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= cb & Str(i) & "で"
                    abuf(num) = cerr & " 要素番号が" & Str(kc) & cd
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
                ns = KsurfFlux(i, 2)
                If ns < 1 Or ns > nm Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= cb & Str(i) & "で"
                    abuf(num) = cerr & " 面番号が" & Str(ns) & cd
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                ElseIf kc >= 1 And kc <= Nelem Then
                    If KSelem(kc, ns) > 0 Then
                        num += 1
                        cerr = "Error" & LTrim(Str(num))
                        cerr &= cb & Str(i) & "で"
                        abuf(num) = cerr & " 内部面が指定されています！"
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If

                End If
            Next

        End If
        '   電荷データ異常チェック


        If NelecP > 0 Then
            cb = "  節点電荷"
            For i = 1 To NelecP

                kc = KelecP(i)
                If kc < 1 Or kc > Npoint Then
                    num += 1
                    cerr = "Error" & LTrim(Str(num))
                    cerr &= cb & "の番号" & Str(i) & "の"
                    abuf(num) = cerr & " 節点番号" & Str(kc) & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If

        '   エラー語の設定

        If num = 0 Then
            If kdisp = 1 Then
                cerr = "データのエラーチェックが終了しました！"
                MsgBox(cerr, , "データＯＫ")
            End If
        Else

            Call ErrorDisp(0, num, abuf)

        End If

    End Sub
    '
    ' ***** データ保留状態チェック
    '
    Public Sub DataStoreCheck(ByRef ix As Integer)

        ' ix returns 0 when there are no unsaved changes. Otherwise it returns the MsgBox result
        ' for the Yes/No prompt, which callers compare with MsgBoxResult.
        ix = 0
        If KdataChange > 0 Then
            Dim msg As String
            msg = Fm & "ファイルが変更されていますが、保存なしでよいですか？"
            ix = MsgBox(msg, MsgBoxStyle.YesNo, "データ変更の警告")
            If ix = MsgBoxResult.Yes Then
                KdataChange = 0

            End If

        End If
    End Sub
    Public Sub DfileInputU(ByVal fxx As String)
        ' Reads the line-based, comma-separated data file that DfileOutU writes. Values sit in
        ' fixed columns of each line, and caption and separator lines are skipped by count. The
        ' reads here must therefore match the writer line for line, or every later value shifts.
        Dim rbuffer() As String
        Dim rreadline As String
        Dim i, j, k, nc As Integer
        Dim inbase As System.IO.StreamReader

        '   ファイルオープン

        inbase = New System.IO.StreamReader(fxx)


        '   プログラム名、版の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        ' The first line must carry the expected label and program name. On a mismatch the file is
        ' closed and nothing after this point is read.
        If rbuffer(0) <> "プログラム名" Then
            MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
            inbase.Close()
            Exit Sub
        Else
            If rbuffer(1) <> "EleMag3D" Then
                MsgBox("データファイルが違います！", , "データエラー")
                inbase.Close()
                Exit Sub
            End If
        End If


        '   要素種類の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        ' The title occupies a whole line, read as is, after the element-kind line.
        KindElem = CInt(rbuffer(1))
        Title = inbase.ReadLine

        If KindElem = 0 Then
            nc = 20
        Else
            MsgBox("六面体要素以外は使用できません！", , "データエラー")
            inbase.Close()
            Exit Sub
        End If

        '   解析種類の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        KindField = CInt(rbuffer(1))

        '   境界節点の自動設定区分

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        KindBound = CInt(rbuffer(1))

        '   節点数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        Npoint = CInt(rbuffer(1))

        '   要素数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        Nelem = CInt(rbuffer(1))

        '   材料データ数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        Nmat = CInt(rbuffer(1))

        '   節点固定数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        NboundP = CInt(rbuffer(1))

        '   面境界数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        NboundS = CInt(rbuffer(1))

        '   電束・磁束境界数の読込み

        If KindField < 2 Then
            ' The flux count line exists only for KindField 0 and 1, the charge count only for 0
            ' and the frequency only for 3. These are the same conditions under which DfileOutU
            ' writes them.
            rreadline = inbase.ReadLine
            rbuffer = rreadline.Split(",")
            Nflux = CInt(rbuffer(1))
        Else
            Nflux = 0
        End If

        '   電荷数の読込み

        If KindField = 0 Then
            rreadline = inbase.ReadLine
            rbuffer = rreadline.Split(",")
            NelecP = CInt(rbuffer(1))
        Else
            NelecP = 0
        End If

        '   正弦波周波数の読込み

        If KindField > 2 Then
            rreadline = inbase.ReadLine
            rbuffer = rreadline.Split(",")
            Cycle = CSng(rbuffer(1))
        End If

        '   ガウス積分点数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        Ngaus = CInt(rbuffer(1))

        '   １節点当りの自由度数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        Ndim = CInt(rbuffer(1))

        '   材料のプロパティー数の読込み

        rreadline = inbase.ReadLine
        rbuffer = rreadline.Split(",")
        Mprop = CInt(rbuffer(1))

        ' ReDim without Preserve clears the previous model, and every array is sized one larger so
        ' that indices can start at 1.
        ReDim NNelem(Nelem, nc)
        ReDim NumMat(Nelem)
        ReDim Xdata(Npoint) : ReDim Ydata(Npoint) : ReDim Zdata(Npoint)
        ReDim NMdiv(Nmat)
        ReDim KindJdef(Nmat)
        ReDim DataMat(Nmat, Mprop)

        ReDim NrestP(NboundP)
        ReDim JdirectP(NboundP, 4) : ReDim VdirectP(NboundP, 4)
        ReDim NrestS(NboundS, 2)
        ReDim JdirectS(NboundS, 4) : ReDim VdirectS(NboundS, 4)

        ReDim KsurfFlux(Nflux, 2)
        ReDim Pnorm(Nflux)

        ReDim KelecP(NelecP)
        ReDim QelecP(NelecP)

        '   要素情報の読込み

        rreadline = inbase.ReadLine
        ' Skips the separator line and the element caption line.
        rreadline = inbase.ReadLine

        For i = 1 To Nelem
            ' The first line of each element holds its number, its material in column 1 and nodes
            ' 1 to 10 in columns 2 to 11.
            rreadline = inbase.ReadLine
            rbuffer = rreadline.Split(",")
            NumMat(i) = CInt(rbuffer(1))
            For j = 1 To 10
                NNelem(i, j) = CInt(rbuffer(j + 1))
            Next

            If nc > 10 Then

                ' The second line holds nodes 11 to 20 in columns 0 to 9. CInt accepts the leading
                ' spaces the writer adds.
                rreadline = inbase.ReadLine
                rbuffer = rreadline.Split(",")

                For j = 11 To nc
                    NNelem(i, j) = CInt(rbuffer(j - 11))
                Next

            End If

        Next

        '   節点データの読込み

        rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
        ' Each node line holds its number, then X, Y and Z in columns 1 to 3. Two lines, a
        ' separator and a caption, come before the nodes.
        For i = 1 To Npoint
            rreadline = inbase.ReadLine
            rbuffer = rreadline.Split(",")
            Xdata(i) = CSng(rbuffer(1))
            Ydata(i) = CSng(rbuffer(2))
            Zdata(i) = CSng(rbuffer(3))
        Next

        NMdivMax = 0

        '   透磁率データの読込み

        If KindField = 1 Or KindField = 2 Then

            ' For KindField 1 and 2 the file holds the division count of each material, then one
            ' caption, then for each material a number line, a column caption and NMdiv+1 rows of
            ' breakpoint and value.
            rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
            For i = 1 To Nmat
                rreadline = inbase.ReadLine
                rbuffer = rreadline.Split(",")
                NMdiv(i) = CInt(rbuffer(1))
                If NMdiv(i) > NMdivMax Then NMdivMax = NMdiv(i)
            Next

            ' Sized by the largest division count, so each material uses only rows 0 to NMdiv(i).
            ReDim BMat(Nmat, NMdivMax)
            ReDim Rmyu(Nmat, NMdivMax)
            rreadline = inbase.ReadLine
            For i = 1 To Nmat
                rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
                For j = 0 To NMdiv(i)
                    rreadline = inbase.ReadLine
                    rbuffer = rreadline.Split(",")
                    BMat(i, j) = CSng(rbuffer(1))
                    Rmyu(i, j) = CSng(rbuffer(2))
                Next

            Next

        End If

        If KindField <> 1 Then

            ' Skips the separator and the property-block caption.
            rreadline = inbase.ReadLine : rreadline = inbase.ReadLine

            Select Case KindField

                Case 0 '   誘電率データの読込み

                    ' For KindField 0 one column caption comes before the rows, and each row has
                    ' Mprop values in columns 1 to Mprop.
                    rreadline = inbase.ReadLine
                    For i = 1 To Nmat
                        rreadline = inbase.ReadLine
                        rbuffer = rreadline.Split(",")
                        For j = 1 To Mprop
                            DataMat(i, j) = CSng(rbuffer(j))
                        Next
                    Next

                Case 2 '   磁化ベクトル入力データの読込み

                    ' For KindField 2, each material has a number line, a definition-kind line, a
                    ' caption line and a value line whose first three columns go to properties 1
                    ' to 3.
                    For i = 1 To Nmat
                        rreadline = inbase.ReadLine
                        rreadline = inbase.ReadLine
                        rbuffer = rreadline.Split(",")
                        KindJdef(i) = CInt(rbuffer(1))
                        rreadline = inbase.ReadLine
                        rreadline = inbase.ReadLine
                        rbuffer = rreadline.Split(",")
                        For j = 1 To 3
                            DataMat(i, j) = CSng(rbuffer(j - 1))
                        Next
                    Next

                Case 3 '   ベクトルポテンシャル入力データの読込み

                    ' For KindField 3, each material has a number line, a caption, a line with two
                    ' values, a kind line, a caption and a line with three values stored as
                    ' properties 3 to 5.
                    For i = 1 To Nmat
                        rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
                        rreadline = inbase.ReadLine
                        rbuffer = rreadline.Split(",")
                        For j = 1 To 2
                            DataMat(i, j) = CSng(rbuffer(j - 1))
                        Next
                        rreadline = inbase.ReadLine
                        rbuffer = rreadline.Split(",")
                        KindJdef(i) = CInt(rbuffer(1))
                        rreadline = inbase.ReadLine
                        rreadline = inbase.ReadLine
                        rbuffer = rreadline.Split(",")
                        For j = 3 To 5
                            DataMat(i, j) = CSng(rbuffer(j - 3))
                        Next
                    Next

            End Select
        End If

        ' nc is reused here as the number of flag/value pairs in each boundary row. That is Ndim
        ' for KindField 0 to 2 and 4 for KindField 3.
        If KindField < 3 Then
            nc = Ndim
        Else
            nc = 4
        End If

        '   境界節点データの読込み

        If NboundP > 0 Then
            ' Skips the separator, the title line and the column caption.
            rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
            rreadline = inbase.ReadLine
            For i = 1 To NboundP
                rreadline = inbase.ReadLine
                rbuffer = rreadline.Split(",")
                NrestP(i) = CInt(rbuffer(1))
                For j = 1 To nc
                    ' Column 0 is the row number and column 1 the node. Pair j sits in columns 2j
                    ' and 2j+1, so the second pair is in columns 4 and 5.
                    k = 2 * j
                    JdirectP(i, j) = CInt(rbuffer(k))
                    VdirectP(i, j) = CSng(rbuffer(k + 1))
                Next
            Next
        End If


        '   面境界データの読込み


        If NboundS > 0 Then

            rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
            rreadline = inbase.ReadLine

            For i = 1 To NboundS
                rreadline = inbase.ReadLine
                rbuffer = rreadline.Split(",")
                NrestS(i, 1) = CInt(rbuffer(1))
                NrestS(i, 2) = CInt(rbuffer(2))
                For j = 1 To nc
                    k = 2 * j
                    ' Face rows carry both an element and a face number, so each pair sits one
                    ' column further right than in node rows.
                    JdirectS(i, j) = CInt(rbuffer(k + 1))
                    VdirectS(i, j) = CSng(rbuffer(k + 2))
                Next
            Next
        End If

        '   境界面異常チェックデータの読込み

        If Nflux > 0 Then
            ' The flux block has only a separator and one caption before its rows. Each row holds
            ' element, face and value in columns 1 to 3.
            rreadline = inbase.ReadLine : rreadline = inbase.ReadLine
            For i = 1 To Nflux
                rreadline = inbase.ReadLine
                rbuffer = rreadline.Split(",")
                For j = 1 To 2
                    KsurfFlux(i, j) = CInt(rbuffer(j))

                Next
                Pnorm(i) = CSng(rbuffer(3))

            Next

        End If

        '   電荷データの読込み

        If NelecP > 0 Then

            ' Each charge row holds its number, the node in column 1 and the charge in column 2.
            rreadline = inbase.ReadLine : rreadline = inbase.ReadLine

            For i = 1 To NelecP

                rreadline = inbase.ReadLine
                rbuffer = rreadline.Split(",")
                KelecP(i) = CInt(rbuffer(1))
                QelecP(i) = CSng(rbuffer(2))
            Next
        End If


        '   ファイルを閉じる

        inbase.Close()

    End Sub
    Public Sub DfileOutU(ByVal fxx As String)

        ' Writes the whole model in the layout DfileInputU reads. Str adds a leading space to
        ' non-negative numbers, which the reader's conversions accept.
        Dim msg, ca, cb, cc, cd, cline As String
        Dim i, j, ifa As Integer
        Dim xb, yb, zb As Single
        '
        '   定数の設定
        cline = "-------------------------------------------------------"
        ca = "" : cb = "" : cc = "" : cd = ""


        '   ファイルオープン

        Dim outbase As System.IO.StreamWriter
        outbase = New System.IO.StreamWriter(fxx)

        '   プログラム名、版の書込み

        msg = "プログラム名,EleMag3D"
        ' Identity line that DfileInputU checks first.
        outbase.WriteLine(msg)

        '   要素種類の書込み

        msg = "要素種類（0:六面体、1:四面体）," & Str(KindElem)
        outbase.WriteLine(msg)
        outbase.WriteLine(Title)

        '   解析種類の書込み

        Select Case KindField
            Case 0
                msg = "解析種類(0:静電界)"
            Case 1
                msg = "解析種類(1:静磁界(電流なし))"
            Case 2
                msg = "解析種類(2:静磁界(電流有り))"
            Case 3
                msg = "解析種類(3:準定常電磁界)"
        End Select

        msg = msg & "," & Str(KindField)
        outbase.WriteLine(msg)

        '   境界節点の自動設定区分の書込み

        msg = "境界の設定区分（0:自動、1:非自動）," & Str(KindBound)
        outbase.WriteLine(msg)

        '   節点数

        msg = "節点数," & Str(Npoint)
        outbase.WriteLine(msg)

        '   要素数

        msg = "要素数," & Str(Nelem)
        outbase.WriteLine(msg)

        '   材料データ数

        msg = "材料データ数," & Str(Nmat)
        outbase.WriteLine(msg)

        '   節点固定数

        Select Case KindField
            Case 0
                ca = "電位固定･非固定の節点数"
                cb = "電位固定･非固定の面の数"
                cc = "電束固定境界の面の数"
                cd = "電荷の節点数"
            Case 1
                ca = "磁位固定･非固定の節点数"
                cb = "磁位固定･非固定の面の数"
                cc = "磁束固定境界の面の数"
            Case 2
                ca = "Ａ固定･非固定の節点数"
                cb = "Ａ固定･非固定の面の数"
            Case 3
                ca = "変数固定･非固定の節点数"
                cb = "変数固定･非固定の面の数"


        End Select


        ' Resets Ndim and Mprop to fixed values for the analysis kind, and zeroes the flux and
        ' charge counts for kinds that do not store them. This changes the state in memory, not
        ' only the file.
        Select Case KindField

            Case 0
                Ndim = 1 : Mprop = 2
            Case 1
                Ndim = 1 : Mprop = 1
                NelecP = 0
            Case 2
                Ndim = 3 : Mprop = 4
                Nflux = 0 : NelecP = 0
            Case 3
                Ndim = 8 : Mprop = 5
                Nflux = 0 : NelecP = 0
        End Select


        ' KindField 3 uses four flag/value pairs per boundary row even though Ndim is set to 8.
        If KindField < 3 Then
            ifa = Ndim
        Else
            ifa = 4
        End If

        msg = ca & "," & Str(NboundP)
        outbase.WriteLine(msg)

        '   面境界数

        msg = cb & "," & Str(NboundS)
        outbase.WriteLine(msg)

        If KindField < 2 Then

            msg = cc & "," & Str(Nflux)
            outbase.WriteLine(msg)

        End If

        If KindField = 0 Then

            msg = cd & "," & Str(NelecP)
            outbase.WriteLine(msg)

        End If

        '   正弦波周波数

        If KindField > 2 Then

            msg = "正弦波周波数(Hz)," & Str(Cycle)
            outbase.WriteLine(msg)

        End If

        '   ガウス積分点数

        msg = "ガウス積分点数," & Str(Ngaus)
        outbase.WriteLine(msg)

        '   １節点当りの自由度数

        msg = "１節点当りの変数の数," & Str(Ndim)
        outbase.WriteLine(msg)

        '   材料のプロパティー数

        msg = "材料データの成分数," & Str(Mprop)
        outbase.WriteLine(msg)

        outbase.WriteLine(cline)

        '   要素情報の書込み

        If KindElem = 0 Then outbase.WriteLine("要素データ (要素番号、材料番号、20節点番号)")

        For i = 1 To Nelem
            msg = Str(i) & "," & Str(NumMat(i))
            For j = 1 To 10
                msg = msg & "," & Str(NNelem(i, j))
            Next
            outbase.WriteLine(msg)
            If KindElem = 0 Then
                ' Hexahedra continue on a second, indented line with nodes 11 to 20. DfileInputU
                ' reads them from columns 0 to 9 of that line.
                msg = "    " & Str(NNelem(i, 11))
                For j = 12 To 20
                    msg = msg & "," & Str(NNelem(i, j))
                Next
                outbase.WriteLine(msg)
            End If

        Next

        outbase.WriteLine(cline)

        '   節点データの書込み

        msg = "節点データ（節点番号、Ｘ座標、Ｙ座標、Ｚ座標）"
        outbase.WriteLine(msg)
        ' X, Y and Z are written with Str, so each value uses the shortest text for its Single
        ' precision.
        For i = 1 To Npoint
            msg = Str(i)
            msg = msg & ",  " & Str(Xdata(i))
            msg = msg & ",  " & Str(Ydata(i))
            msg = msg & ",  " & Str(Zdata(i))
            outbase.WriteLine(msg)
        Next

        '   透磁率データの書込み

        If KindField = 1 Or KindField = 2 Then
            outbase.WriteLine(cline)
            outbase.WriteLine("各材料の透磁率区分数（材料番号、区分数)")
            For i = 1 To Nmat
                msg = "  " & Str(i) & ",  " & Str(NMdiv(i))
                outbase.WriteLine(msg)
            Next

            outbase.WriteLine("各材料の透磁率データ")
            For i = 1 To Nmat
                msg = "材料番号," & Str(i)
                outbase.WriteLine(msg)
                outbase.WriteLine("  区分番号、磁束密度、透磁率")
                For j = 0 To NMdiv(i)
                    msg = "    " & Str(j) & ",  " & Str(BMat(i, j))
                    msg = msg & ",  " & Str(Rmyu(i, j))
                    outbase.WriteLine(msg)
                Next

            Next
        End If


        '   各材料物性値データの書込み

        If KindField <> 1 Then
            outbase.WriteLine(cline)
            outbase.WriteLine("各材料の物性データ")

            Select Case KindField

                Case 0 '   誘電率データの書込み

                    outbase.WriteLine("材料番号、誘電率、電荷密度")
                    For i = 1 To Nmat
                        msg = Str(i)
                        For j = 1 To Mprop
                            msg = msg & ",   " & Str(DataMat(i, j))
                        Next
                        outbase.WriteLine(msg)

                    Next

                Case 2 '   磁化ベクトル入力データの書込み

                    For i = 1 To Nmat
                        msg = "材料番号," & Str(i)
                        outbase.WriteLine(msg)
                        msg = "  定義区分（0:Ｊ・座標軸方向、1:Ｊ・対面方向、"
                        msg = msg & "2:Ｍ・座標軸方向、3:Ｍ・対面方向）"
                        msg = msg & "," & Str(KindJdef(i))
                        outbase.WriteLine(msg)
                        Select Case KindJdef(i)
                            Case 0
                                msg = "  電流密度Ｊx、Ｊy、Ｊz"
                            Case 1
                                msg = "  要素面番号、電流密度Ｊ、ダミー"
                            Case 2
                                msg = "  磁化Ｍx、Ｍy、Ｍz"
                            Case 3
                                msg = "  要素面番号、磁化Ｍ、ダミー"
                        End Select
                        outbase.WriteLine(msg)

                        xb = DataMat(i, 1)
                        yb = DataMat(i, 2)
                        zb = DataMat(i, 3)
                        msg = "    " & Str(xb) & "," & Str(yb) & "," & Str(zb)
                        outbase.WriteLine(msg)

                    Next

                Case 3 '   ベクトルポテンシャル入力データの書込み

                    For i = 1 To Nmat
                        msg = "材料番号," & Str(i)
                        outbase.WriteLine(msg)

                        xb = DataMat(i, 1)
                        yb = DataMat(i, 2)

                        msg = "  透磁率、導電率"
                        outbase.WriteLine(msg)
                        msg = "    " & Str(xb) & "," & Str(yb)
                        outbase.WriteLine(msg)
                        msg = "  電流密度定義区分（0:座標軸方向、1:対面方向）"
                        msg = msg & "," & Str(KindJdef(i))
                        outbase.WriteLine(msg)
                        If KindJdef(i) = 0 Then
                            msg = "  電流密度Ｊx、Ｊy、Ｊz"
                        Else
                            msg = "  要素面番号、電流密度Ｊ、ダミー"
                        End If
                        outbase.WriteLine(msg)
                        xb = DataMat(i, 3)
                        yb = DataMat(i, 4)
                        zb = DataMat(i, 5)
                        msg = "    " & Str(xb) & "," & Str(yb) & "," & Str(zb)
                        outbase.WriteLine(msg)

                    Next

            End Select
        End If


        '   節点固定データの書込み


        If NboundP > 0 Then
            outbase.WriteLine(cline)

            Select Case KindField

                Case 0
                    ca = "＜電位固定･非固定の節点＞"
                    cb = "No.、節点番号、電位拘束、電位値"
                Case 1
                    ca = "＜磁位固定･非固定の節点＞"
                    cb = "No.、節点番号、磁位拘束、磁位値"
                Case 2
                    ca = "＜Ａ固定･非固定の節点＞"
                    cb = "No.、節点番号、Ａx拘束、Ａx値、"
                    cb &= "Ａy拘束、Ａy値、Ａz拘束、Ａz値"
                Case 3
                    ca = "＜変数固定･非固定の節点＞"
                    cb = "No.、節点番号、Ａx拘束、Ａx値、Ａy拘束、Ａy値、"
                    cb &= "Ａz拘束、Ａz値、電位拘束、電位値"
            End Select

            outbase.WriteLine(ca)
            outbase.WriteLine(cb)

            ' Writes ifa flag/value pairs after the row and node numbers, matching the columns
            ' DfileInputU reads.
            For i = 1 To NboundP
                msg = Str(i) & ",  " & Str(NrestP(i))

                For j = 1 To ifa
                    msg = msg & ",  " & Str(JdirectP(i, j))
                    msg = msg & ",  " & Str(VdirectP(i, j))
                Next
                outbase.WriteLine(msg)

            Next

        End If

        '   面境界データの書込み

        If NboundS > 0 Then
            outbase.WriteLine(cline)


            Select Case KindField
                Case 0
                    ca = "＜電位固定･非固定の面＞"
                    cb = "No.、要素番号、面番号、電位拘束、電位値"
                Case 1
                    ca = "＜磁位固定･非固定の面＞"
                    cb = "No.、要素番号、面番号、磁位拘束、磁位値"
                Case 2
                    ca = "＜Ａ固定･非固定の面＞"
                    cb = "No.、要素番号、面番号、Ａx拘束、Ａx値、"
                    cb &= "Ａy拘束、Ａy値、Ａz拘束、Ａz値"
                Case 3
                    ca = "＜変数固定･非固定の面＞"
                    cb = "No.、要素番号、面番号、Ａx拘束、Ａx値、Ａy拘束、Ａy値、"
                    cb &= "Ａz拘束、Ａz値、電位拘束、電位値"
            End Select

            outbase.WriteLine(ca)
            outbase.WriteLine(cb)

            For i = 1 To NboundS
                ' Face rows place the element and face numbers before the pairs.
                msg = Str(i) & ",  " & Str(NrestS(i, 1))
                msg = msg & ",  " & Str(NrestS(i, 2))

                For j = 1 To ifa
                    msg = msg & ",  " & Str(JdirectS(i, j))
                    msg = msg & ",  " & Str(VdirectS(i, j))
                Next
                outbase.WriteLine(msg)
            Next

        End If
        '   境界面異常チェックデータの書込み

        If Nflux > 0 Then

            outbase.WriteLine(cline)

            Select Case KindField
                Case 0
                    msg = "電束密度境界（境界番号、要素番号、面番号、"
                    msg &= "電束密度ｑ（単位面積当り））"
                Case 1
                    msg = "磁束密度境界（境界番号、要素番号、面番号、"
                    msg &= "磁束密度ｑ（単位面積当り））"
            End Select

            outbase.WriteLine(msg)

            For i = 1 To Nflux
                msg = Str(i)
                For j = 1 To 2
                    msg = msg & ",  " & Str(KsurfFlux(i, j))

                Next
                msg = msg & ",  " & Str(Pnorm(i))
                outbase.WriteLine(msg)

            Next

        End If

        '   電荷データの書込み

        If NelecP > 0 Then

            outbase.WriteLine(cline)
            msg = "節点電荷データ（電荷番号、節点番号、電荷量）"
            outbase.WriteLine(msg)

            For i = 1 To NelecP

                msg = Str(i)
                msg = msg & ",   " & Str(KelecP(i))
                msg = msg & ",   " & Str(QelecP(i))
                outbase.WriteLine(msg)

            Next

        End If

        ' Nothing here catches errors, so a failure to create or write the file reaches the caller
        ' before the confirmation box is shown.
        outbase.Close()

        msg = "データをファイルへ保存しました。"
        MsgBox(msg, , "ファイル保存完了")

    End Sub
    '
    ' *****  ネットで右上にある節点の探索
    '
    Private Sub DistComp(ByRef ic As Integer, ByVal kbuf() As Integer)

        ' Decides which of two faces is nearer the eye. ic = 0 when the reference face in
        ' KsurfPoint is nearer, and 1 when the face in kbuf is nearer or equally near. The eye is
        ' at model point (0, −Rlenmodel, Eyeh).
        Dim i, j, k, kp, kq, nc, nch, ik As Integer
        Dim ks, kr, kcp, kcq As Integer
        Dim nm, alpha, alphab, beta, eps, epsb, rk1, rk2, xb, yb, zb As Single
        Dim xbuf(2), ybuf(2), xd(2), yd(2) As Single

        ' nc counts the face's node positions and nm = 0.25 averages its four corners. Both are
        ' set only for hexahedra.
        If KindElem = 0 Then nc = 8 : nm = 0.25

        ic = -1

        For i = 1 To nc - 1 Step 2
            kp = KsurfPoint(i)
            ' Walks the four corner-to-corner edges (1–3, 3–5, 5–7 and 7–1) of the reference face,
            ' leaving out the mid-side nodes.
            j = i + 2
            If j > nc Then j = 1
            kq = KsurfPoint(j)

            xbuf(1) = Xscreen(kp) : ybuf(1) = Yscreen(kp)
            xbuf(2) = Xscreen(kq) : ybuf(2) = Yscreen(kq)

            xb = Xmodel(kp) - Xmodel(kq)
            yb = Ymodel(kp) - Ymodel(kq)
            zb = Zmodel(kp) - Zmodel(kq)
            ' The crossing tolerance is 1e-4 of the edge's 3D length.
            eps = 0.0001 * Math.Sqrt(xb * xb + yb * yb + zb * zb)
            For j = 1 To nc - 1 Step 2

                kr = kbuf(j)
                ks = j + 2
                If ks > nc Then ks = 1
                nch = kbuf(ks)

                ik = 0
                ' Edges that share a node with the reference edge are skipped, because they meet
                ' at that shared vertex and its depth is the same for both faces.
                If kp = kr Or kp = nch Then
                    ik = 1
                ElseIf kq = kr Or kq = nch Then
                    ik = 1
                End If

                If ik = 0 Then

                    xd(1) = Xscreen(kr) : yd(1) = Yscreen(kr)
                    xd(2) = Xscreen(nch) : yd(2) = Yscreen(nch)

                    ' alpha is the fraction along the reference edge and alphab the fraction along
                    ' the other face's edge. A negative alpha means they do not cross on screen.
                    Call CrosPoint(alpha, alphab, eps, xbuf, ybuf, xd, yd)

                    If alpha >= 0.0 Then

                        xb = 1.0 - alpha
                        xd(1) = xb * Xmodel(kp) + alpha * Xmodel(kq)
                        ' The crossing point is interpolated on each edge in 3D. y is shifted by
                        ' Rlenmodel and z by −Eyeh, so that the squared length below is the
                        ' squared distance from the eye.
                        yd(1) = xb * Ymodel(kp) + alpha * Ymodel(kq) + Rlenmodel
                        zb = xb * Zmodel(kp) + alpha * Zmodel(kq) - Eyeh

                        rk1 = xd(1) * xd(1) + yd(1) * yd(1) + zb * zb

                        xb = 1.0 - alphab
                        xd(1) = xb * Xmodel(kr) + alphab * Xmodel(nch)
                        yd(1) = xb * Ymodel(kr) + alphab * Ymodel(nch) + Rlenmodel
                        zb = xb * Zmodel(kr) + alphab * Zmodel(nch) - Eyeh

                        rk2 = xd(1) * xd(1) + yd(1) * yd(1) + zb * zb

                        ' The first crossing found settles the result. Equal distances count as
                        ' the other face being nearer.
                        If rk1 < rk2 Then
                            ic = 0
                        Else
                            ic = 1
                        End If

                        ik = -1
                        Exit For
                    End If

                End If
            Next

            If ik < 0 Then Exit For

        Next

        ' If no edges cross on screen, the distances from the eye to the four-corner centroids of
        ' the two faces decide instead.
        If ic < 0 Then

            xd(1) = 0.0 : yd(1) = 0.0 : zb = 0.0
            For i = 1 To nc - 1 Step 2
                j = KsurfPoint(i)
                xd(1) += Xmodel(j) : yd(1) += Ymodel(j) : zb += Zmodel(j)
            Next

            ' Example: corners with model X values 0, 2, 2 and 0 give a centroid X of 0.25 · 4 =
            ' 1.
            xd(1) = nm * xd(1) : yd(1) = nm * yd(1) + Rlenmodel
            zb = nm * zb - Eyeh

            rk1 = xd(1) * xd(1) + yd(1) * yd(1) + zb * zb

            xd(1) = 0.0 : yd(1) = 0.0 : zb = 0.0
            For i = 1 To nc - 1 Step 2
                j = kbuf(i)
                xd(1) += Xmodel(j) : yd(1) += Ymodel(j) : zb += Zmodel(j)
            Next

            xd(1) = nm * xd(1) : yd(1) = nm * yd(1) + Rlenmodel
            zb = nm * zb - Eyeh

            rk2 = xd(1) * xd(1) + yd(1) * yd(1) + zb * zb

            If rk1 < rk2 Then
                ic = 0
            Else
                ic = 1
            End If
        End If

    End Sub
    '
    ' *****  フォーカス四角の表示 
    '
    Public Sub DrawFocusRect(ByRef gr As System.Drawing.Graphics)

        ' Draws the mouse rectangle. The corners are sorted first so that width and height are
        ' never negative, and the Single values are rounded to whole pixels.
        Dim rect As Drawing.Rectangle
        Dim pt1 As Point
        Dim pt2 As Point

        If Xmouse(1) <= Xmouse(2) Then
            pt1.X = Xmouse(1) : pt2.X = Xmouse(2)
        Else
            pt1.X = Xmouse(2) : pt2.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then
            pt1.Y = Ymouse(1) : pt2.Y = Ymouse(2)
        Else
            pt1.Y = Ymouse(2) : pt2.Y = Ymouse(1)
        End If

        rect.X = pt1.X : rect.Y = pt1.Y

        rect.Width = pt2.X - pt1.X : rect.Height = pt2.Y - pt1.Y

        gr.DrawRectangle(Pens.DarkGray, rect)

    End Sub
    '
    ' *****  節点境界値の表示
    '
    Public Sub DrawNodeVar(ByRef gr As System.Drawing.Graphics, ByVal aa As String, ByVal xb As Single, ByVal yb As Single)

        Dim xc, yc As Single
        Dim strFont As New Font("ＭＳ ゴシック", 10.0, FontStyle.Bold)

        ' Draws the text in white at four one-pixel offsets, then in purple at the exact spot, so
        ' the label keeps a light outline over any fill colour.
        xc = xb - 1 : yc = yb

        gr.DrawString(aa, strFont, Brushes.White, xc, yc)

        xc = xb + 1 : gr.DrawString(aa, strFont, Brushes.White, xc, yc)

        xc = xb : yc = yb - 1

        gr.DrawString(aa, strFont, Brushes.White, xc, yc)

        yc = yb + 1 : gr.DrawString(aa, strFont, Brushes.White, xc, yc)

        gr.DrawString(aa, strFont, Brushes.Purple, xb, yb)

    End Sub
    '
    ' *****  図面寸法に対するモデルの倍率計算
    '
    Public Sub DrawScale(ByVal dpixb As Single, ByVal dpiyb As Single, ByVal xlen As Single, ByVal ylen As Single, ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)


        ' Sets XYscale, the pixels per drawing unit that fit both the x and y ranges into xlen by
        ' ylen pixels. The ratio Cfix corrects for unequal horizontal and vertical resolution.
        Dim xscale, yscale As Single

        ' Cfix is the vertical resolution divided by the horizontal. XYCalc applies it to y when
        ' it is below 1 and to x otherwise.
        Cfix = dpiyb / dpixb

        Dim xb As Single
        Dim yb As Single
        xb = xmax - xmin
        yb = ymax - ymin

        ' Dividing yscale by Cfix here, or multiplying xscale by Cfix below, keeps the scale
        ' matched to XYCalc. For example, with Cfix below 1, ymax − ymin maps to exactly ylen
        ' pixels when yscale is chosen.
        If Cfix < 1.0 Then

            If xb = 0.0 Then

            Else
                xscale = xlen / xb

            End If
            If yb = 0.0 Then

            Else
                yscale = ylen / yb
                yscale /= Cfix
            End If


        Else
            If xb = 0.0 Then

            Else
                xscale = Cfix * xlen / xb
            End If
            If yb = 0.0 Then

            Else
                yscale = ylen / yb
            End If

        End If

        ' The smaller scale wins so that both ranges fit. Example: with Cfix = 1, 800×600 pixels
        ' and ranges of 10 and 5, the scales are 80 and 120, so 80 is used. A zero range uses the
        ' other axis's scale, and two zero ranges leave 0.
        If xb = 0.0 Then
            XYscale = yscale
        ElseIf yb = 0.0 Then
            XYscale = xscale
        Else
            If yscale < xscale Then
                XYscale = yscale
            Else
                XYscale = xscale
            End If
        End If

    End Sub
    '
    ' *****  図面表示用表示配列のダイメンション
    '
    Public Sub Elem3DPrep()

        ' Sizes the per-node display arrays to Npoint and KdrawElem to Nelem, marks every element
        ' drawn and resets the label switches and size factors. It must run after the node and
        ' element counts are known and before any projection routine.
        Dim i As Integer

        ReDim KdrawElem(Nelem)

        ReDim Xmodel(Npoint) : ReDim Ymodel(Npoint) : ReDim Zmodel(Npoint)
        ReDim Xscreen(Npoint) : ReDim Yscreen(Npoint)

        ReDim Xview(Npoint) : ReDim Yview(Npoint)
        ReDim Zview(Npoint)

        KE1 = 1 : KE2 = Nelem
        KnumDisp = 0 : KnumSize = 8

        For i = KE1 To KE2
            KdrawElem(i) = 1
        Next


        KrearTreat = 1


        KnumDisp = 0
        KdispENum = 0 : KdispPNum = 0 : KdispSNum = 0
        KdispMat = 0

        Rlenmax = 0

        DistFactor = 0


    End Sub
    '
    ' *****  隣り合っているかのチェック
    '
    Public Sub ElemRelation(ByRef icc As Integer, ByVal ie As Integer, ByVal ib As Integer)

        Dim i, j, k, kp, kq, nc As Integer


        ' Sets icc = 1 as soon as elements ie and ib share any corner node. Each of ie's eight
        ' corners is compared with each of ib's eight corners. Otherwise icc is left unchanged, so
        ' the caller must clear it first.
        If KindElem = 0 Then
            For k = 1 To 7 Step 2
                kp = NNelem(ie, k)
                For j = 1 To 7 Step 2
                    kq = NNelem(ib, j)
                    If kp = kq Then
                        icc = 1 : Exit Sub
                    End If
                Next
                For j = 13 To 19 Step 2
                    kq = NNelem(ib, j)
                    If kp = kq Then
                        icc = 1 : Exit Sub
                    End If
                Next
            Next

            For k = 13 To 19 Step 2
                kp = NNelem(ie, k)

                For j = 1 To 7 Step 2
                    kq = NNelem(ib, j)
                    If kp = kq Then
                        icc = 1 : Exit Sub
                    End If
                Next
                For j = 13 To 19 Step 2
                    kq = NNelem(ib, j)
                    If kp = kq Then
                        icc = 1 : Exit Sub
                    End If
                Next
            Next
        End If
    End Sub

    '
    ' *****  マウスによる要素検索
    '
    Public Sub ElemSearch(ByRef k1 As Integer, ByRef k2 As Integer)

        ' Keeps drawn only the elements whose every node lies inside the mouse rectangle. Elements
        ' not drawn before stay hidden. k1 and k2 return the lowest and highest element numbers
        ' kept.
        Dim i, j, k, nc, k10, k20 As Integer
        Dim rs, rsb, rsc As Single
        Dim kwork(0 To Nelem) As Integer

        k10 = 0

        If KindElem = 0 Then nc = 20

        k1 = 0

        For i = 1 To Nelem

            kwork(i) = KdrawElem(i)

            If KdrawElem(i) > 0 Then

                For j = 1 To nc

                    k = NNelem(i, j)

                    rs = Xscreen(k) - Xmouse(1) : rsc = Xscreen(k) - Xmouse(2)

                    ' A node passes when its X lies between Xmouse(1) and Xmouse(2) and its Y
                    ' between Ymouse(2) and Ymouse(1), so the corners must be in that order.
                    If rs >= 0.0 And rsc <= 0.0 Then

                        rsb = Yscreen(k) - Ymouse(2)

                        rsc = Yscreen(k) - Ymouse(1)

                        If rsb >= 0.0 And rsc <= 0.0 Then

                            ' The element is accepted only once its last node passes. The first
                            ' node outside hides the element and skips its remaining nodes.
                            If j = nc Then
                                KdrawElem(i) = 1

                                If k1 = 0 Then
                                    k1 = 1 : k10 = i : k20 = i
                                Else
                                    If i < k10 Then
                                        k10 = i
                                    ElseIf i > k20 Then
                                        k20 = i
                                    End If

                                End If
                            End If

                        Else
                            KdrawElem(i) = 0 : Exit For

                        End If

                    Else
                        KdrawElem(i) = 0 : Exit For
                    End If
                Next

            End If

        Next

        k1 = k10
        k2 = k20

        ' If nothing was selected, the previous KdrawElem is restored from kwork, and k1 and k2
        ' both return 0.
        If k1 = 0 Then
            For i = 1 To Nelem
                KdrawElem(i) = kwork(i)
            Next
        End If

    End Sub
    '
    ' *****  隣接要素検索（立体）
    '
    Public Sub ElemSearch3(ByRef nd As Integer)

        ' Marks in KAppSide the listed faces that lie completely inside the mouse rectangle, and
        ' counts them in nd. It first clears every element's flags for all six faces.
        Dim i, j, k, kp, kr, nc, ns, nsp As Integer
        Dim rs, rsb As Single

        If KindElem = 0 Then
            nc = 6 : nsp = 8
        End If

        For i = 1 To Nelem
            For j = 1 To nc
                KAppSide(i, j) = 0
            Next
        Next

        nd = 0
        For k = 1 To NSdraw
            i = KEorder(k)
            ns = KSorder(k)
            ' Faces that OutSideCheck found shared between two elements are never selected.
            If KEInside(i, ns) = 0 Then
                If KindElem = 0 Then
                    Call SurfaceSet(i, ns, KsurfPoint)
                End If
                For j = 1 To nsp
                    kp = KsurfPoint(j)
                    rs = Xscreen(kp) - Xmouse(1)
                    rsb = Xscreen(kp) - Xmouse(2)
                    If rs >= 0.0 And rsb <= 0.0 Then
                        rs = Yscreen(kp) - Ymouse(2)
                        rsb = Yscreen(kp) - Ymouse(1)
                        If rs >= 0.0 And rsb <= 0.0 Then
                            ' As in ElemSearch, the face is marked only when its eighth node
                            ' passes. The first node outside ends the test.
                            If j = nsp Then
                                KAppSide(i, ns) = 1 : nd += 1
                            End If
                        Else
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub
    '
    ' *****  エラーメッセージの表示
    '
    Private Sub ErrorDisp(ByVal kind As Integer, ByVal num As Integer, ByRef abuf() As String)

        Dim i As Integer
        Dim csp, cms As String

        ' Joins the messages with line breaks. kind > 0 adds the notice that checking stopped
        ' early.
        csp = vbCrLf
        cms = ""
        For i = 1 To num
            cms &= abuf(i) & csp
        Next

        If kind > 0 Then cms &= "データチェックを打切りました！！"

        MsgBox(cms, , "データエラー")

    End Sub
    '
    ' *****  面の法線の表の内側チェック
    '
    Public Sub EyeCheck(ByVal k1 As Integer, ByVal k2 As Integer)

        ' Back-face test. For every face of a drawn element still marked 0 in KSelem, it compares
        ' the face normal with the direction from the face centre to the eye. A face turned away,
        ' or seen exactly edge-on, is marked −1.
        Dim i, j, k, ns, nc, nca, ncb As Integer
        Dim xb, yb, zb, rlen, rx, ry, rz, rs As Single
        Dim snor(3), stemp(3), sbase(3), rbase(3), rtemp(3) As Single


        If KindElem = 0 Then nc = 6 : ncb = 8 : nca = 4

        For i = k1 To k2
            If KdrawElem(i) > 0 Then


                For j = 1 To nc
                    If KSelem(i, j) = 0 Then

                        If KindElem = 0 Then
                            Call SurfaceSet(i, j, KsurfPoint)
                        End If

                        xb = 0.0 : yb = 0.0 : zb = 0.0

                        ' Uses the four mid-side nodes at positions 2, 4, 6 and 8. Their average
                        ' is the face centre, and the nodes at positions 2 and 4 span the two
                        ' vectors of the normal.
                        For k = 2 To ncb Step 2

                            ns = KsurfPoint(k)
                            xb += Xmodel(ns) : yb += Ymodel(ns) : zb += Zmodel(ns) - Eyeh
                            Select Case k
                                Case 2
                                    sbase(2) = Xmodel(ns)
                                    rbase(2) = Ymodel(ns) : rtemp(2) = Zmodel(ns) - Eyeh
                                Case 4
                                    sbase(3) = Xmodel(ns)
                                    rbase(3) = Ymodel(ns) : rtemp(3) = Zmodel(ns) - Eyeh

                            End Select
                        Next

                        ' Index 1 of sbase, rbase and rtemp now holds the centre, with sbase for
                        ' x, rbase for y and rtemp for z. z is already shifted by −Eyeh.
                        sbase(1) = xb / nca : rbase(1) = yb / nca : rtemp(1) = zb / nca

                        ' Unit vector from the face centre towards the eye at (0, −Rlenmodel,
                        ' Eyeh).
                        snor(1) = -sbase(1)
                        snor(2) = -(Rlenmodel + rbase(1))
                        snor(3) = -rtemp(1)

                        rlen = Math.Sqrt(snor(1) * snor(1) + snor(2) * snor(2) + snor(3) * snor(3))

                        snor(1) /= rlen : snor(2) /= rlen : snor(3) /= rlen

                        ' Cross product of (node 2 − centre) and (node 4 − centre). Its sign
                        ' follows the node order SurfaceSet gives for the face.
                        xb = (rbase(2) - rbase(1)) * (rtemp(3) - rtemp(1))
                        xb -= (rtemp(2) - rtemp(1)) * (rbase(3) - rbase(1))

                        yb = (rtemp(2) - rtemp(1)) * (sbase(3) - sbase(1))
                        yb -= (sbase(2) - sbase(1)) * (rtemp(3) - rtemp(1))

                        zb = (sbase(2) - sbase(1)) * (rbase(3) - rbase(1))
                        zb -= (rbase(2) - rbase(1)) * (sbase(3) - sbase(1))

                        rlen = Math.Sqrt(xb * xb + yb * yb + zb * zb)

                        stemp(1) = xb / rlen : stemp(2) = yb / rlen : stemp(3) = zb / rlen

                        xb = 0.0

                        For k = 1 To 3
                            xb += snor(k) * stemp(k)
                        Next

                        ' Only faces still at 0 are tested, so faces marked 1 as shared are never
                        ' changed. OuterReset puts the −1 marks back to 0 before a new view is
                        ' checked.
                        If xb <= 0.0 Then KSelem(i, j) = -1

                    End If
                Next

            End If

        Next

    End Sub
    '
    ' *****  電荷データの重複チェック
    '
    Public Sub FDatDupCheck(ByRef nd As Integer)

        ' Merges repeated charge nodes. The first row stays and takes the charge of the last
        ' duplicate. Example: nodes [3, 5, 3] with charges [1, 2, 9] become [3, 5] with [9, 2]. nd
        ' returns the number of rows removed.
        Dim i, j, k, kboundb As Integer
        Dim nrestb() As Integer
        Dim vboundb() As Single
        Dim ktemp() As Integer

        ReDim ktemp(NelecP)

        nd = 0
        For i = 1 To NelecP - 1
            If ktemp(i) = 0 Then
                For j = i + 1 To NelecP
                    If KelecP(i) = KelecP(j) Then
                        nd += 1
                        ktemp(j) = -1
                        QelecP(i) = QelecP(j)
                    End If
                Next
            End If
        Next

        If nd > 0 Then


            ReDim nrestb(NelecP)
            ReDim vboundb(NelecP)
            For i = 1 To NelecP
                nrestb(i) = KelecP(i)
                vboundb(i) = QelecP(i)
            Next

            kboundb = NelecP - nd
            ReDim KelecP(kboundb)
            ReDim QelecP(kboundb)
            kboundb = 0

            For i = 1 To NelecP
                If ktemp(i) = 0 Then
                    kboundb += 1
                    KelecP(kboundb) = nrestb(i)
                    QelecP(kboundb) = vboundb(i)

                End If
            Next
            NelecP = kboundb
            NelecPb = kboundb

        End If

    End Sub
    '
    ' *****  Ｆｉｌｅ名の作成
    '
    Public Sub FileName(ByVal fxx As String, ByRef fxb As String)
        Dim ik As Integer

        ' Returns everything before the first dot anywhere in the string. Example: "model.v2.dat"
        ' gives "model". A string with no dot is returned whole.
        ik = InStr(fxx, ".")

        If ik > 0 Then
            fxb = Microsoft.VisualBasic.Left(fxx, ik - 1)
        Else
            fxb = fxx
        End If

    End Sub
    '
    ' *****  フリーメモリーの調査
    '
    Public Function FreeMemoryGet() As Single
        ' The available physical memory in kilobytes.
        Return My.Computer.Info.AvailablePhysicalMemory / 1024

    End Function
    '
    '  ***** ガウス点の設定
    '
    Public Sub GausSet()
        ' Standard three-point Gauss–Legendre rule: positions −√0.6, 0 and +√0.6 with weights 5/9,
        ' 8/9 and 5/9, which add up to 2 over [−1, 1].
        PosGaus(3) = 0.77459667
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0.0
        WeightG(1) = 5.0 / 9.0
        WeightG(3) = WeightG(1)
        WeightG(2) = 8.0 / 9.0
    End Sub
    '
    ' *****  表面磁束密度の２重接点のチェック
    '
    Public Sub HDatDupCheck(ByRef nd As Integer)

        ' Merges repeated flux entries that name the same element and face. The first row stays
        ' with the value of the last duplicate, and nd returns the number of rows removed.
        Dim i, j, k, ktemp As Integer
        Dim kboundb(,) As Integer
        Dim Pnormb() As Single
        Dim KtempS() As Integer

        ReDim KtempS(Nflux)

        nd = 0
        For i = 1 To Nflux - 1
            If KtempS(i) = 0 Then
                For j = i + 1 To Nflux
                    If KsurfFlux(i, 1) = KsurfFlux(j, 1) Then
                        If KsurfFlux(i, 2) = KsurfFlux(j, 2) Then
                            nd += 1
                            KtempS(j) = -1
                            Pnorm(i) = Pnorm(j)
                        End If

                    End If
                Next
            End If
        Next

        If nd > 0 Then

            ReDim kboundb(Nflux, 2)
            ReDim Pnormb(Nflux)
            For i = 1 To Nflux
                For k = 1 To 2
                    kboundb(i, k) = KsurfFlux(i, k)
                Next
                Pnormb(i) = Pnorm(i)
            Next

            ktemp = Nflux - nd
            ReDim KsurfFlux(ktemp, 2)
            ReDim Pnorm(ktemp)
            ktemp = 0
            For i = 1 To Nflux
                If KtempS(i) = 0 Then
                    ktemp += 1
                    For k = 1 To 2
                        KsurfFlux(ktemp, k) = kboundb(i, k)
                    Next
                    Pnorm(ktemp) = Pnormb(i)

                End If
            Next
            Nflux = ktemp
            Nfluxb = ktemp

        End If

    End Sub
    '
    ' *****  ２次要素と１次要素との接点の作成
    '
    Public Sub InnerCheck2(ByVal k1 As Integer, ByVal k2 As Integer)

        ' Finds faces shared by two drawn elements numbered k1 to k2. Both faces get KSelem = 1,
        ' and the four edges of each get a 1 in KinnerLine. KSelem must already be sized for all
        ' elements.
        Dim i, j, k, ka, kb, na, kp, jb, i104, j104, k104, kp1, kc, ncd, nce, k5 As Integer
        Dim k8, k9 As Integer
        Dim nuke As Integer
        Dim mwork(,) As Integer
        Dim kwork(8) As Integer

        If KindElem = 0 Then
            ka = 6 : ncd = 4 : nce = 7
            ' The edge flags are cleared here on every call, which gives twelve slots per element.
            ReDim KinnerLine(12 * Nelem)
        End If

        ReDim mwork(Nelem, ka)
        '
        ' *****  各面の初期化
        '
        For i = k1 To k2 - 1

            If KdrawElem(i) > 0 Then

                For j = 1 To ka
                    ' nuke is cleared only at an element's first face. Once ElemRelation sets it,
                    ' later candidates skip the shared-corner test until a hidden element clears
                    ' it again.
                    If j = 1 Then
                        nuke = 0
                    End If

                    If mwork(i, j) = 0 Then
                        '
                        '  *****  次回対象面作成
                        '
                        If KindElem = 0 Then
                            Call SurfaceSet(i, j, KsurfPoint)
                        End If
                        kp = 0

                        For i104 = i + 1 To k2
                            If KdrawElem(i104) > 0 Then

                                ' The quick corner-sharing test is done before the more expensive
                                ' face comparison.
                                If nuke = 0 Then
                                    '
                                    ' *****  隣接要素の有無チェック
                                    '
                                    Call ElemRelation(nuke, i, i104)
                                End If

                                If nuke > 0 Then
                                    '
                                    '  *****  面の探索
                                    '
                                    For k104 = 1 To ka
                                        If mwork(i104, k104) = 0 Then

                                            If KindElem = 0 Then
                                                Call SurfaceSet(i104, k104, kwork)
                                            End If

                                            kp1 = KsurfPoint(1)
                                            na = 0

                                            ' Two faces match when the candidate holds the same
                                            ' four corners in the reverse cyclic order. Example:
                                            ' corners (a, b, c, d) match (a, d, c, b), found by
                                            ' stepping backwards by 2 through positions 7, 5, 3
                                            ' and 1 from the matching corner.
                                            For kc = 1 To nce Step 2
                                                If kp1 = kwork(kc) Then
                                                    k5 = kc
                                                    For k8 = 3 To nce Step 2
                                                        k5 -= 2
                                                        If k5 < 1 Then k5 = nce
                                                        If KsurfPoint(k8) <> kwork(k5) Then
                                                            na = 1 : Exit For
                                                        End If
                                                    Next

                                                    If na <> 0 Then
                                                        Exit For
                                                    End If


                                                    kp = 1

                                                    ' A matched face is also marked in mwork, so it is
                                                    ' never searched again as a base or as a candidate.
                                                    KSelem(i, j) = 1
                                                    KSelem(i104, k104) = 1

                                                    mwork(i, j) = 1 : mwork(i104, k104) = 1

                                                    ' Records the four edges of both faces through
                                                    ' KSideLine, which numbers edges globally.
                                                    For k9 = 1 To ncd
                                                        jb = KSideLine(i, j, k9)
                                                        KinnerLine(jb) = 1
                                                        jb = KSideLine(i104, k104, k9)
                                                        KinnerLine(jb) = 1
                                                    Next

                                                    Exit For
                                                End If
                                            Next

                                            If kp = 1 Then
                                                Exit For
                                            End If

                                        End If
                                    Next

                                    If kp = 1 Then
                                        Exit For
                                    End If
                                End If

                            Else
                                ' A hidden element resets the corner-sharing result, so the next
                                ' candidate is tested again.
                                nuke = 0
                            End If
                        Next

                    End If

                Next

            End If

        Next


    End Sub
    '
    ' *****  ２次要素と１次要素との接点の作成
    '
    Private Sub InnerCheck2S()

        ' Marks every face shared by two elements in the whole model with KSelem = 1. Display
        ' flags are ignored. DataCheck uses it to spot flux boundaries placed on internal faces.
        Dim i, j, k, nce, nuke, k8 As Integer
        Dim i104, k104, kc, na, kq, kp1, kp As Integer
        Dim mwork(,) As Integer
        Dim kwork(8) As Integer

        If KindElem = 0 Then nce = 6 : k8 = 8

        ReDim mwork(Nelem, nce)
        ' KSelem is rebuilt from zero, so earlier marks, including the −1 back-face marks, are
        ' lost.
        ReDim KSelem(Nelem, nce)

        For i = 1 To Nelem

            For j = 1 To nce
                If mwork(i, j) = 0 Then
                    '
                    '  *****  初期化
                    '
                    If KindElem = 0 Then
                        Call SurfaceSet(i, j, KsurfPoint)
                    End If
                    nuke = 0
                    '
                    '  *****  次回対象面作成
                    '
                    For i104 = i + 1 To Nelem

                        For k104 = 1 To nce
                            If mwork(i104, k104) = 0 Then
                                '
                                '  *****  面の探索
                                '
                                If KindElem = 0 Then
                                    Call SurfaceSet(i104, k104, kwork)
                                End If
                                kc = KsurfPoint(1)
                                na = 0

                                ' Compares all eight nodes. After the first node matches, the
                                ' candidate is read backwards one position at a time, because
                                ' neighbouring faces list the same nodes in opposite directions.
                                For kp1 = 1 To k8
                                    If kc = kwork(kp1) Then
                                        kq = kp1
                                        For kp = 2 To k8
                                            kq -= 1
                                            If kq < 1 Then kq = k8

                                            If KsurfPoint(kp) <> kwork(kq) Then
                                                na = 1 : Exit For
                                            End If
                                        Next

                                        If na = 0 Then
                                            nuke = 1
                                            KSelem(i, j) = 1
                                            KSelem(i104, k104) = 1
                                            mwork(i, j) = 1

                                            mwork(i104, k104) = 1
                                            Exit For
                                        End If

                                    End If
                                Next
                                If nuke = 1 Then
                                    Exit For
                                End If
                            End If

                        Next

                        If nuke = 1 Then
                            Exit For
                        End If
                    Next

                End If
            Next
        Next
    End Sub
    '
    ' *****  ヤコビーマトリクスの逆変換のチェックと定数設定
    '
    ' ***  2004/06/14
    '
    Public Sub JacobElem(ByVal ie As Integer, ByVal kgaus As Integer, ByVal numg As Integer, ByRef dj As Double)

        ' Evaluates the Jacobian at the point last passed to ShapeFunc, using the element
        ' coordinates in XE, YE and ZE. It returns the determinant in dj and the global
        ' derivatives in Dx, Dy and Dz. ShapeFunc must have been called with kind > 0 at the same
        ' point.
        Dim i, j, k As Integer
        Dim nd, nc As Integer

        Dim rbase As Double

        Dim aalert = "計算実行エラー"

        If KindElem = 0 Then nc = 20

        For i = 1 To 3
            For j = 1 To 3
                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0
            Next
        Next

        ' kgaus > 0 also stores the Gauss point's global position, interpolated through Shape, in
        ' slot numg.
        If kgaus > 0 Then

            XG(numg) = 0.0 : YG(numg) = 0.0 : ZG(numg) = 0.0

            For i = 1 To nc
                XG(numg) += XE(i) * Shape(i)
                YG(numg) += YE(i) * Shape(i)
                ZG(numg) += ZE(i) * Shape(i)

            Next
        End If

        ' RJmat(r, c) is the sum over the nodes of the local derivative r times coordinate c. Rows
        ' are s, t and u, and columns are x, y and z.
        For i = 1 To nc
            For j = 1 To 3

                Select Case j
                    Case 1
                        rbase = XE(i)
                    Case 2
                        rbase = YE(i)
                    Case 3
                        rbase = ZE(i)

                End Select

                RJmat(1, j) += Ds(i) * rbase
                RJmat(2, j) += Dt(i) * rbase
                RJmat(3, j) += Du(i) * rbase
            Next

        Next

        ' Cofactors, stored transposed, so that RinvJ times RJmat equals the determinant times the
        ' identity.
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)

        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)

        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)

        ' Determinant by cofactor expansion along the first row of the Jacobian.
        rbase = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
        dj = rbase + RJmat(1, 3) * RinvJ(3, 1)

        ' A zero or negative volume means the element is inverted or degenerate. The message names
        ' the element and Gauss point, and End then stops the whole application.
        If dj <= 0.0 Then
            MsgBox("要素" & LTrim(Str(ie)) & "（ガウス点" & LTrim(Str(numg)) & "）でヤコビアン体積が負か０になりました。", , aalert)
            End
        End If

        ' Dx = (adjugate · [Ds, Dt, Du]) / det. Example: an element of side 1 has J = 0.5I, det =
        ' 0.125 and adjugate 0.25I, so Dx = 2·Ds.
        For i = 1 To nc

            For j = 1 To 3
                rbase = RinvJ(j, 1) * Ds(i) + RinvJ(j, 2) * Dt(i)
                rbase = (rbase + RinvJ(j, 3) * Du(i)) / dj

                Select Case j
                    Case 1
                        Dx(i) = rbase
                    Case 2
                        Dy(i) = rbase
                    Case 3
                        Dz(i) = rbase
                End Select

            Next

        Next

    End Sub
    '
    ' *****  ヤコビーマトリクスの逆変換のチェックと定数設定
    '
    Public Sub JacobElem2(ByVal ie As Integer, ByVal numg As Integer, ByRef dj As Double, ByVal knode() As Integer)

        ' Builds the Jacobian and its adjugate from only the nodes listed in knode(1..8). It does
        ' not compute the determinant or the global derivatives, and it leaves dj unchanged.
        Dim i, j, k As Integer
        Dim nd, nc As Integer

        Dim rbase As Double

        If KindElem = 0 Then nc = 8

        For i = 1 To 3
            For j = 1 To 3

                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0

            Next

        Next

        ' knode holds local node positions, so the same index selects both the coordinate and the
        ' derivative of that node.
        For i = 1 To nc
            j = knode(i)
            For k = 1 To 3

                Select Case k
                    Case 1
                        rbase = XE(j)
                    Case 2
                        rbase = YE(j)
                    Case 3
                        rbase = ZE(j)

                End Select

                RJmat(1, k) += Ds(j) * rbase
                RJmat(2, k) += Dt(j) * rbase
                RJmat(3, k) += Du(j) * rbase
            Next

        Next

        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)

        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)

        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)

    End Sub
    '
    ' *****  ヤコビーマトリクスの逆変換のチェックと定数設定
    '
    Public Sub JacobElemC(ByVal ie As Integer, ByVal numg As Integer, ByRef kh As Integer, ByRef dj As Double)

        ' Same Jacobian work as JacobElem, but a bad volume returns kh = −1 instead of stopping
        ' the program. The caller must check kh before using Dx, Dy and Dz.
        Dim i, j, k, nc As Integer
        Dim rbase As Double


        If KindElem = 0 Then nc = 20

        kh = 0

        For i = 1 To 3
            For j = 1 To 3

                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0

            Next

        Next

        ' Always interpolates the Gauss point position, and the TEA values into TGA, in slot numg.
        XG(numg) = 0.0 : YG(numg) = 0.0 : ZG(numg) = 0.0 : TGA(numg) = 0.0

        For i = 1 To nc
            XG(numg) = XG(numg) + XE(i) * Shape(i)
            YG(numg) = YG(numg) + YE(i) * Shape(i)
            ZG(numg) = ZG(numg) + ZE(i) * Shape(i)
            TGA(numg) = TGA(numg) + TEA(i) * Shape(i)

        Next

        For i = 1 To nc
            For k = 1 To 3

                Select Case k
                    Case 1
                        rbase = XE(i)
                    Case 2
                        rbase = YE(i)
                    Case 3
                        rbase = ZE(i)

                End Select

                RJmat(1, k) += Ds(i) * rbase
                RJmat(2, k) += Dt(i) * rbase
                RJmat(3, k) += Du(i) * rbase
            Next

        Next

        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)

        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)

        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)

        rbase = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
        dj = rbase + RJmat(1, 3) * RinvJ(3, 1)

        ' On failure, RinvJ and RJmat are already filled but Dx, Dy and Dz still hold the previous
        ' element's values.
        If dj <= 0.0 Then
            kh = -1 : Exit Sub
        End If


        For i = 1 To nc

            For j = 1 To 3
                rbase = RinvJ(j, 1) * Ds(i) + RinvJ(j, 2) * Dt(i)
                rbase = (rbase + RinvJ(j, 3) * Du(i)) / dj

                Select Case j
                    Case 1
                        Dx(i) = rbase
                    Case 2
                        Dy(i) = rbase
                    Case 3
                        Dz(i) = rbase
                End Select

            Next

        Next

    End Sub
    Public Function KSideLine(ByVal ib As Integer, ByVal kb As Integer, ByVal kk As Integer) As Integer

        ' Returns the global edge number of edge kk (1 to 4) of face kb of element ib. Each
        ' element owns slots 12·(ib−1)+1 to 12·ib. It returns 0 when the element kind is not a
        ' hexahedron.
        Dim kp As Integer

        If KindElem = 0 Then
            Select Case kb
                Case 1
                    kp = kk
                Case 2
                    ' Face 2 uses local edges 12 down to 9.
                    kp = 13 - kk
                Case 3
                    Select Case kk
                        Case 1
                            kp = 5
                        Case 2
                            kp = 9
                        Case 3
                            kp = 6
                        Case 4
                            kp = 1
                    End Select
                Case 4
                    Select Case kk
                        Case 1
                            kp = 7
                        Case 2
                            kp = 11
                        Case 3
                            kp = 8
                        Case 4
                            kp = 3
                    End Select
                Case 5
                    Select Case kk
                        Case 1
                            kp = 6
                        Case 2
                            kp = 10
                        Case 3
                            kp = 7
                        Case 4
                            kp = 2
                    End Select
                Case 6
                    Select Case kk
                        Case 1
                            kp = 8
                        Case 2
                            kp = 12
                        Case 3
                            kp = 5
                        Case 4
                            kp = 4
                    End Select
            End Select
            ' Example: element 3, face 2, edge 1 gives 12·2 + 12 = 36.
            KSideLine = 12 * (ib - 1) + kp
        End If
    End Function
    '
    ' *****  材料データ数の拡張
    '
    Public Sub MDatSet2(ByVal nm1 As Integer, ByVal nm2 As Integer)

        ' Grows the material arrays from nm1 to nm2 entries. Existing rows are copied back after
        ' each ReDim, and the new rows start at zero. nm2 must not be smaller than nm1.
        Dim i, j, k As Integer

        Dim databuf(,) As Single
        Dim nbuf1() As Integer
        Dim rbuf1(,) As Single
        Dim rbuf1b(,) As Single

        ReDim databuf(nm1, Mprop)
        For i = 1 To nm1
            For j = 1 To Mprop
                databuf(i, j) = DataMat(i, j)
            Next
        Next

        ReDim DataMat(nm2, Mprop)
        For i = 1 To nm1
            For j = 1 To Mprop
                DataMat(i, j) = databuf(i, j)
            Next
        Next

        If KindField = 1 Or KindField = 2 Then

            ' k starts at 1, so NMdivMax never ends below 1, even when every material has 0
            ' divisions.
            k = 1
            ReDim nbuf1(nm1)

            For i = 1 To nm1
                nbuf1(i) = NMdiv(i)
                If NMdiv(i) > k Then k = NMdiv(i)
            Next

            ReDim rbuf1(nm1, k)
            ReDim rbuf1b(nm1, k)
            For i = 1 To nm1
                For j = 0 To NMdiv(i)
                    rbuf1(i, j) = Rmyu(i, j)
                    rbuf1b(i, j) = BMat(i, j)
                Next
            Next

            ReDim NMdiv(nm2)

            NMdivMax = k
            ReDim Rmyu(nm2, NMdivMax)
            ReDim BMat(nm2, NMdivMax)
            For i = 1 To nm1
                NMdiv(i) = nbuf1(i)
                For j = 0 To NMdiv(i)
                    Rmyu(i, j) = rbuf1(i, j)
                    BMat(i, j) = rbuf1b(i, j)
                Next
            Next

        End If

        ' KindJdef exists only for KindField 2 and 3.
        If KindField > 1 Then

            ReDim nbuf1(nm1)
            For i = 1 To nm1
                nbuf1(i) = KindJdef(i)
            Next
            ReDim KindJdef(nm2)

            For i = 1 To nm1
                KindJdef(i) = nbuf1(i)
            Next
        End If

    End Sub
    '
    ' *****  ミニ並べ替え
    '
    Public Sub MiniSort2(ByVal kbuf() As Integer, ByRef nsort() As Integer, ByVal work() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)

        ' Refines an order already sorted by the primary key in work. Within each run of equal
        ' primary values, nodes are sorted by the coordinate named in kbuf(2). Within equal
        ' secondary values, they are sorted by the coordinate in kbuf(3). nsort is rewritten in
        ' place.
        Dim i, j, k, kc, k1, l, l0, l1, l2, nt, ik As Integer
        Dim ktemp(10), kbase(10), kwb(10) As Integer
        Dim wbase(10) As Single
        Dim rwork(10) As Single
        Dim rbase As Single

        i = 1

        Do

            ' Only exact equality starts a run, so nearly equal values stay in primary order.
            If work(i) = work(i + 1) Then

                rbase = work(i)

                k1 = i

                ' k ends at the last index of the run of equal values starting at i.
                For j = i + 1 To Npoint
                    If rbase <> work(j) Then Exit For
                    k = j
                Next

                l1 = k - k1 + 1

                ReDim kbase(l1)
                ReDim wbase(l1)

                kc = 0

                For j = k1 To k

                    kc += 1 : kbase(kc) = kc : l0 = nsort(j)

                    ' kbase holds positions relative to k1, so after sorting it records which run
                    ' member goes where.
                    Select Case kbuf(2)
                        Case 1
                            wbase(kc) = xbuf(l0)
                        Case 2
                            wbase(kc) = ybuf(l0)
                        Case 3
                            wbase(kc) = zbuf(l0)

                    End Select

                Next

                ' Sorts the run's positions by the secondary coordinate. wbase ends up sorted too,
                ' which lets runs of equal secondary values be found next.
                Call ShellSortStd(l1, kbase, wbase)

                j = 1
                Do
                    ' Inside the run, each group of equal secondary values is sorted again by the
                    ' tertiary coordinate.
                    If wbase(j) = wbase(j + 1) Then

                        rbase = wbase(j)

                        l0 = j
                        For l = j + 1 To l1
                            If rbase <> wbase(l) Then Exit For
                            nt = l
                        Next

                        l2 = nt - l0 + 1

                        ReDim kwb(l2)
                        ReDim rwork(l2)
                        ReDim ktemp(l2)

                        kc = 0

                        For l = l0 To nt
                            kc += 1 : ktemp(kc) = kbase(l) : kwb(kc) = kc

                            ' Maps a relative position back to its node number through the primary
                            ' order.
                            ik = nsort(k1 + kbase(l) - 1)

                            Select Case kbuf(3)

                                Case 1
                                    rwork(kc) = xbuf(ik)
                                Case 2
                                    rwork(kc) = ybuf(ik)
                                Case 3
                                    rwork(kc) = zbuf(ik)

                            End Select

                        Next

                        Call ShellSortStd(l2, kwb, rwork)

                        For l = 1 To l2

                            ' Rewrites that group of kbase using the order from the tertiary sort.
                            kc = l0 + l - 1 : kbase(kc) = ktemp(kwb(l))

                        Next

                        j = nt + 1

                    Else
                        j += 1
                    End If
                Loop Until j >= l1

                ' Turns the relative positions into node numbers, then writes them back over the
                ' run. Example: three nodes with equal X and Y values [2, 1, 3] come out in the
                ' order 2, 1, 3.
                For l = 1 To l1

                    kc = k1 + kbase(l) - 1 : kbase(l) = nsort(kc)
                Next
                For l = 1 To l1

                    kc = k1 + l - 1 : nsort(kc) = kbase(l)
                Next

                i = k + 1

            Else
                i += 1
            End If

        Loop Until i >= Npoint


    End Sub
    '
    ' *****  全体座標変換
    '
    Public Sub ModelTrans(ByVal nb As Integer, ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)

        ' Applies TransMat in place to points 1 to nb. Each point is multiplied by the 3x3
        ' rotation part, then the translation in column 4 is added.
        Dim i, j, k As Integer
        Dim rs As Single


        Dim xyz(3) As Single

        For i = 1 To nb
            xyz(1) = xbuf(i) : xyz(2) = ybuf(i) : xyz(3) = zbuf(i)

            For j = 1 To 3
                rs = 0.0
                For k = 1 To 3
                    rs += TransMat(j, k) * xyz(k)
                Next
                ' The fourth homogeneous coordinate is taken as 1, so row 4 of the matrix is never
                ' used.
                rs += TransMat(j, 4)

                Select Case j
                    Case 1
                        xbuf(i) = rs
                    Case 2
                        ybuf(i) = rs
                    Case 3
                        zbuf(i) = rs
                End Select

            Next

        Next

    End Sub
    '
    ' ***  マウスの値を図面座標に変換(2004/01/06)
    '
    Public Sub MouseCalc()

        ' Inverse of XYCalc. It converts both mouse corners in place from pixels to drawing
        ' coordinates, flipping Y because pixel rows grow downwards.
        Dim i As Integer
        Dim xb, xbb, yb, ybb As Single

        For i = 1 To 2
            xb = Xmouse(i)
            yb = Ymouse(i)

            ' Example: with Cfix = 1, XYscale = 80, Xlower = 50 and XaxisMin = 0, pixel x = 130
            ' gives (130 − 50)/80 = 1.
            If Cfix < 1.0 Then
                xbb = (xb - Xlower) / XYscale + XaxisMin
                ybb = (Yupper - yb) / XYscale / Cfix + YaxisMin
            Else
                xbb = Cfix * (xb - Xlower) / XYscale + XaxisMin
                ybb = (Yupper - yb) / XYscale + YaxisMin
            End If
            Xmouse(i) = xbb : Ymouse(i) = ybb
        Next

    End Sub
    '
    '  ***** マウスによる表面の点隣接探索     05/12/15
    '
    Public Sub MousePointSearch(ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single)

        ' Returns in kp the surface node closest on screen to pixel (xb, yb), or 0 when the face
        ' list is empty. Faces are scanned from the end of the list towards the front.
        Dim i, j, ie, ns, rk, nc As Integer
        Dim r1, r2, rb, rd As Single
        Dim Knase() As Integer

        If KindElem = 0 Then nc = 8

        ReDim Knase(Npoint)

        kp = 0

        For i = NSdraw To 1 Step -1

            ie = KEorder(i) : ns = KSorder(i)

            If KindElem = 0 Then SurfaceSet(ie, ns, KsurfPoint)

            For j = 1 To nc

                rk = KsurfPoint(j)

                ' Knase makes each node count once, even though it belongs to several listed
                ' faces.
                If Knase(rk) = 0 Then

                    Knase(rk) = 1

                    r1 = Xscreen(rk) : r2 = Yscreen(rk)

                    Call XYCalc(r1, r2)

                    r1 -= xb : r2 -= yb

                    rd = r1 * r1 + r2 * r2

                    ' Compares squared pixel distances. A strict < keeps the first node found
                    ' among equal distances, which is the one on the face later in the list.
                    If kp = 0 Or rd < rb Then
                        kp = rk : rb = rd
                    End If

                End If

            Next
        Next

    End Sub
    Public Sub OptFileIn()

        ' Reads the five option lines written by OptFileOut. A missing or unreadable file leaves
        ' the current values, and Val turns text that is not a number into 0.
        Dim i As Integer
        Dim msg As String

        msg = DirOpen & "\ElMa3DMenu.tmp"

        Try
            Dim outbase As System.IO.StreamReader

            outbase = New System.IO.StreamReader(msg)

            For i = 1 To 3
                Koption(i) = Val(outbase.ReadLine)
            Next
            Kscreen = Val(outbase.ReadLine)
            KcomSide = Val(outbase.ReadLine)
            outbase.Close()

        Catch ex As Exception

        End Try

    End Sub
    Public Sub OptFileOut()

        ' Writes the three options, Kscreen and KcomSide, one per line, in the order OptFileIn
        ' reads them.
        Dim i As Integer
        Dim msg As String

        msg = DirOpen & "\ElMa3DMenu.tmp"

        Dim outbase As System.IO.StreamWriter

        outbase = New System.IO.StreamWriter(msg)

        For i = 1 To 3
            outbase.WriteLine(Koption(i))
        Next
        outbase.WriteLine(Kscreen)
        outbase.WriteLine(KcomSide)

        outbase.Close()

    End Sub
    '
    '  ***** 境界外点処理
    '
    Public Sub OuterReset(ByVal k1 As Integer, ByVal k2 As Integer)

        ' Clears the −1 back-face marks for elements k1 to k2 and keeps the shared-face marks.
        Dim i, j, nc As Integer

        If KindElem = 0 Then nc = 6

        For i = k1 To k2
            For j = 1 To nc
                If KSelem(i, j) < 0 Then KSelem(i, j) = 0
            Next
        Next

    End Sub
    '
    ' ***  境界内部の関係チェック
    '
    Public Sub OutSideCheck()

        ' Marks in KEInside every face shared by two drawn elements, using the same reverse-order
        ' node comparison as InnerCheck2S. KEInside is recreated, so the marks from the last call
        ' are cleared.
        Dim i, j, k, ncc, na, ncb As Integer
        Dim ia, ja, ioc As Integer
        Dim nc, nc2, ism, ism2 As Integer
        Dim mwork(8) As Integer

        ReDim KEInside(Nelem, 6)

        If KindElem = 0 Then nc = 8 : nc2 = 6

        For i = 1 To Nelem - 1

            If KdrawElem(i) > 0 Then
                For j = 1 To nc2

                    If KEInside(i, j) = 0 Then
                        '
                        '  *****  面の初期化
                        '
                        If KindElem = 0 Then
                            Call SurfaceSet(i, j, KsurfPoint)
                        End If
                        ism = 0
                        '
                        '  *****  次回対象面作成
                        '
                        For ia = i + 1 To Nelem

                            If KdrawElem(ia) > 0 Then
                                For ja = 1 To nc2

                                    If KEInside(ia, ja) = 0 Then
                                        '
                                        '  *****  面の探索
                                        '
                                        If KindElem = 0 Then
                                            Call SurfaceSet(ia, ja, mwork)
                                        End If

                                        ncc = KsurfPoint(1)

                                        na = 0

                                        ' The matching face must hold the same eight nodes
                                        ' backwards, starting from the node equal to this face's
                                        ' first node.
                                        For k = 1 To nc
                                            If ncc = mwork(k) Then
                                                ncb = k
                                                For ioc = 2 To nc
                                                    ncb -= 1
                                                    If ncb < 1 Then ncb = nc

                                                    If KsurfPoint(ioc) <> mwork(ncb) Then
                                                        na = 1 : Exit For
                                                    End If
                                                Next
                                                '
                                                '  *****  同一面か否か
                                                '
                                                If na = 0 Then
                                                    ism = 1
                                                    KEInside(i, j) = 1
                                                    KEInside(ia, ja) = 1
                                                    Exit For
                                                End If

                                            End If

                                        Next
                                        '
                                        '  *****  隣接面発見
                                        '
                                        If ism = 1 Then
                                            Exit For
                                        End If

                                    End If

                                Next

                            End If
                            '
                            '  *****  隣接面発見
                            '
                            If ism = 1 Then
                                Exit For
                            End If
                        Next


                    End If


                Next

            End If

        Next

    End Sub
    Public Sub PaintExe(ByRef gr As System.Drawing.Graphics, ByVal ncount As Integer, ByVal colorx As System.Drawing.Color, ByVal kind As Integer)

        ' Fills the polygon given by Xdraw and Ydraw with vertices 1 to ncount in colorx, and
        ' outlines it in black when kind > 0.
        Dim i As Integer

        Dim pt(ncount - 1) As Point

        Dim hBrush As New SolidBrush(colorx)

        For i = 1 To ncount
            ' Converting Single to Integer rounds halves to the even neighbour. The small offset
            ' pushes exact halves upwards, so 2.5 becomes 3, not 2.
            pt(i - 1).X = Xdraw(i) + 0.001
            pt(i - 1).Y = Ydraw(i) + 0.001
        Next

        gr.FillPolygon(hBrush, pt)
        hBrush.Dispose()

        If kind > 0 Then
            gr.DrawPolygon(System.Drawing.Pens.Black, pt)
        End If

    End Sub
    '
    ' *****  パースペクティブ変換
    '
    Public Sub PerspecCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByVal rlenscreen As Single, ByRef xvbuf() As Single, ByRef yvbuf() As Single, ByRef zvbuf() As Single, ByRef xsbuf() As Single, ByRef ysbuf() As Single)

        ' Projects each node of the drawn elements k1 to k2 once. The screen coordinates are the
        ' view x and y scaled by rlenscreen over the depth, with y measured from the eye height
        ' Eyeh.
        Dim i, j, k, kp, nc As Integer
        Dim rs As Single
        Dim kwork(Npoint) As Integer

        If KindElem = 0 Then nc = 20

        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To nc
                    kp = NNelem(i, j)
                    If kwork(kp) = 0 Then
                        ' Example: rlenscreen = 100 and depth 50 give a factor of 2, so view x =
                        ' 10 lands at screen x = 20.
                        rs = rlenscreen / zvbuf(kp)
                        xsbuf(kp) = rs * xvbuf(kp)
                        ysbuf(kp) = rs * (yvbuf(kp) - Eyeh)

                        kwork(kp) = 1

                    End If
                Next

            End If
        Next

    End Sub
    Public Sub PlaneCutElem()
        '
        ' *****  22/11/07
        '
        Dim k, kc, nc, kp, kr As Integer
        ' Hides every drawn element that has any node on the cut side of a plane normal to the
        ' axis picked by KE3DCut(1). It uses the file coordinates, not the transformed ones.
        Dim xb, yb As Single

        If KindElem = 0 Then nc = 20

        ' The threshold is VE3DCut(1) minus VE3DCut(2) for a positive KE3DCut(2), and plus it
        ' otherwise.
        If KE3DCut(2) > 0 Then
            yb = VE3DCut(1) - VE3DCut(2)
        Else
            yb = VE3DCut(1) + VE3DCut(2)
        End If

        For kc = 1 To Nelem
            If KdrawElem(kc) > 0 Then
                k = 0
                For kp = 1 To nc
                    kr = NNelem(kc, kp)
                    Select Case KE3DCut(1)
                        Case 1
                            xb = Xdata(kr)
                        Case 2
                            xb = Ydata(kr)
                        Case 3
                            xb = Zdata(kr)

                    End Select

                    ' Example: axis Y, VE3DCut = (5, 1) and a positive side give threshold 4, so
                    ' any element with a node at y = 3.9 is hidden.
                    If KE3DCut(2) > 0 Then
                        If xb < yb Then k = 1
                    Else
                        If xb > yb Then k = 1
                    End If

                    If k > 0 Then KdrawElem(kc) = 0 : Exit For

                Next

            End If

        Next

    End Sub
    '
    ' *****  新しい方式でのナンバリング
    '
    ' *** 2004/01/07
    '
    Public Sub PnumImproveNew(ByRef mb As Integer, ByVal mbx As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)

        ' Tries three node orderings, sorting first by X, then by Y, then by Z. It keeps the
        ' ordering with the smallest band width. If that beats mbx it stores the new numbering in
        ' Kcomp. Otherwise mb returns mbx and Kcomp is left unchanged.
        Dim i, j, m, n, jkm, k, l, ik, mbb As Integer
        Dim rlenmax As Single

        Dim Kjun(3) As Integer
        Dim Kjunp(3) As Integer
        Dim kwork(Npoint) As Integer
        Dim rbase(3) As Single

        ' Marks all elements drawn, so BandWidth2 and AxisCheck see the whole mesh. Any display
        ' selection is replaced.
        For i = 1 To Nelem
            KdrawElem(i) = 1
        Next

        AxisCheck(1, Nelem, rlenmax)

        mbb = 0

        For i = 1 To 3
            Kjun(1) = i
            ' The two remaining axes serve as the second and third keys, with the wider span
            ' first. Example: spans X 10, Y 2 and Z 5 with X primary give key order X, Z, Y.
            Select Case i
                Case 1
                    m = 2 : n = 3
                Case 2
                    m = 3 : n = 1
                Case 3
                    m = 1 : n = 2
            End Select

            rbase(m) = AxisMax(m) - AxisMin(m)
            rbase(n) = AxisMax(n) - AxisMin(n)

            If rbase(m) > rbase(n) Then
                Kjun(2) = m : Kjun(3) = n
            Else
                Kjun(2) = n : Kjun(3) = m
            End If

            ' kwork receives each node's new number for this ordering.
            Call ShellSort2(Kjun, kwork, xbuf, ybuf, zbuf)
            Call BandWidth2(mb, kwork)

            ' The first ordering is always kept. Later ones replace it only when strictly
            ' narrower, so ties keep the earlier axis.
            ik = 0
            If i = 1 Then
                ik = 1
            ElseIf mb < mbb Then
                ik = 1
            End If

            If ik > 0 Then
                For j = 1 To 3
                    Kjunp(j) = Kjun(j)
                Next
                mbb = mb

            End If
        Next
        '
        '  *****  ナンバの再設定
        '
        If mbb < mbx Then

            ' The best ordering is sorted again because kwork now holds the last ordering tried,
            ' not the best one.
            For j = 1 To 3
                Kjun(j) = Kjunp(j)
            Next
            Call ShellSort2(Kjun, kwork, xbuf, ybuf, zbuf)
            Call BandWidth2(mb, kwork)
            For j = 1 To Npoint
                Kcomp(j) = kwork(j)
            Next

        Else
            ' No ordering beat mbx.
            mb = mbx
        End If

    End Sub
    '
    ' *****  現在点における近似点の探索
    '
    Public Sub PointSearch(ByRef nd As Integer)

        ' Marks in KAppPoint each node of a listed face whose screen position lies inside the
        ' mouse rectangle, and counts them in nd. KAppPoint must already be sized to Npoint.
        Dim i, j, ib, ie, ns, k, nc As Integer
        Dim rk, rks As Single


        ' Also recreates KinnerLine, which clears the edge flags InnerCheck2 set.
        If KindElem = 0 Then nc = 8 : ReDim KinnerLine(12 * Nelem)

        For i = 1 To Npoint
            KAppPoint(i) = 0
        Next

        nd = 0
        For ib = 1 To NSdraw
            ie = KEorder(ib) : ns = KSorder(ib)

            If KindElem = 0 Then Call SurfaceSet(ie, ns, KsurfPoint)

            For j = 1 To nc
                k = KsurfPoint(j)

                ' Nodes already marked are skipped, so a node shared by several faces counts once.
                If KAppPoint(k) = 0 Then
                    rk = Xscreen(k) - Xmouse(1)
                    rks = Xscreen(k) - Xmouse(2)
                    If rk >= 0.0 And rks <= 0.0 Then
                        rk = Yscreen(k) - Ymouse(2)
                        rks = Yscreen(k) - Ymouse(1)
                        If rk >= 0.0 And rks <= 0.0 Then
                            KAppPoint(k) = 1
                            nd += 1
                        End If
                    End If
                End If
            Next
        Next

    End Sub
    '
    ' *****  領域誤差内にある場合のチェック
    '
    Public Sub RangeCheck(ByRef kh As Integer, ByVal epsL As Single, ByRef xrange() As Single, ByRef xrange2() As Single, ByRef yrange() As Single, ByRef yrange2() As Single)

        kh = 0

        ' kh = 1 when the two boxes fail to overlap by at least epsL in x, or then in y. Example:
        ' x ranges [0, 10] and [10, 20] with epsL = 0.1 give 10 < 10.1, so touching boxes count as
        ' apart.
        If xrange(2) < xrange2(1) + epsL Or xrange2(2) < xrange(1) + epsL Then
            kh = 1
            Exit Sub
        End If
        If yrange(2) < yrange2(1) + epsL Or yrange2(2) < yrange(1) + epsL Then
            kh = 1
        End If


    End Sub
    '
    ' ***** 緩和計算
    '
    Public Sub RelaxCalc(ByRef tfb As Double, ByVal tfx As Double, ByVal tfxx As Double)

        ' Damps an iteration. tfb is the new value, tfx the current one and tfxx the previous one.
        ' The step is first limited, then the result is a weighted average of the three values.
        Dim ra, rb, rc As Double

        ra = tfb - tfx

        rb = Math.Abs(ra)

        rc = Math.Abs(tfx - tfxx)

        ' A step larger than the last change is cut to that size. If the last change was zero, the
        ' step is cut to 20% of itself.
        If rb > rc Then
            If rc = 0 Then rc = 0.2 * rb
            tfb = tfx + ra * rc / rb
        End If

        ' Example: tfb = 10, tfx = 4 and tfxx = 2. The step of 6 is cut to 2, giving 6, and then
        ' (6 + 12 + 2)/5 = 4.
        tfb = (tfb + 3.0 * tfx + tfxx) / 5.0

    End Sub
    '
    ' ***** 空中配置
    '
    Public Sub RotateCalc(ByVal kind As Integer, ByRef theta As Single)


        ' Turns the mouse drag between the two corners into a rotation angle. Its sign depends on
        ' the drag quadrant and kind, and its size is 0.06 per unit of drag length.
        Dim rxb, ryb As Integer
        Dim xla, xlb As Single


        Dim kvalue As Integer

        xla = Xmouse(2) - Xmouse(1) : xlb = Ymouse(2) - Ymouse(1)

        ' Assigning to Integer rounds the drag components to whole units before they are tested
        ' and measured.
        rxb = xla : ryb = xlb


        kvalue = 0

        ' Each kind allows two opposite quadrants, with +1 for one and −1 for the other. A drag in
        ' the other two quadrants leaves kvalue at 0, which gives no rotation. A zero x component
        ' counts as negative.
        Select Case kind
            Case 1
                If rxb > 0 Then
                    If ryb >= 0 Then
                        kvalue = -1
                    Else
                        kind = 0
                    End If
                Else
                    If ryb >= 0 Then
                        kind = 0
                    Else
                        kvalue = 1
                    End If
                End If

            Case 2
                If rxb > 0 Then
                    If ryb >= 0 Then
                        kind = 0
                    Else
                        kvalue = -1
                    End If
                Else
                    If ryb >= 0 Then
                        kvalue = 1
                    Else
                        kind = 0
                    End If
                End If

            Case 3
                If rxb > 0 Then
                    If ryb >= 0 Then
                        kvalue = 1
                    Else
                        kind = 0
                    End If
                Else
                    If ryb >= 0 Then
                        kind = 0
                    Else
                        kvalue = -1
                    End If
                End If

            Case 4
                If rxb > 0 Then
                    If ryb >= 0 Then
                        kind = 0
                    Else
                        kvalue = 1
                    End If
                Else
                    If ryb >= 0 Then
                        kvalue = -1
                    Else
                        kind = 0
                    End If
                End If

        End Select

        Dim rlen As Single


        rlen = System.Math.Sqrt(rxb * rxb + ryb * ryb)

        ' Example: a drag of (30, 40) with kind 1 gives kvalue −1 and length 50, so theta = −3.
        theta = kvalue * 3.0 * rlen / 50.0


    End Sub
    '
    ' *****  丸めの準備
    '
    Public Sub RoundPrep(ByRef kind As Integer, ByRef nb As Integer, ByVal zb As Single)

        ' Works out, as AxisValueTreat does, the rounding scale for value zb. kind = 0 means
        ' rounding to multiples of 10^nb, and kind = 1 means rounding to nb decimal places.
        Dim za As Single

        za = zb

        nb = 0

        ' Example: zb = 350 → 35 → 3.5, which rounds to 4, below 10, so nb = 2 and kind = 0.
        If CInt(Int(za)) > 0 Then
            kind = 0
            Do
                If CInt(za) >= 10 Then
                    nb = nb + 1
                    za *= 0.1

                Else
                    Exit Do
                End If
            Loop
        Else
            ' Example: zb = 0.03 → 0.3, which rounds to 0 → 3, so nb = 2 and kind = 1.
            kind = 1
            Do
                If CInt(za) > 0 Then
                    Exit Do
                Else
                    nb = nb + 1
                    za *= 10.0
                End If

            Loop

        End If


    End Sub
    '
    ' *****  丸めで精度を下げる。
    '
    Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)

        ' Rounds zb in place at the scale chosen by RoundPrep or AxisValueTreat. The scaled value
        ' goes through an Integer, which rounds halves to even.
        Dim ia As Integer

        ' Example for kind 0, nb = 2: 1234 → 12.34 → 12 → 1200. Example for kind 1, nb = 3:
        ' 0.012345 → 12.345 → 12 → 0.012.
        If kind = 0 Then
            ia = CSng(zb * (10 ^ (0 - nb)))
            zb = ia * (10 ^ nb)
        Else
            ia = CSng(zb * (10 ^ nb))
            zb = ia * (10 ^ (0 - nb))
        End If


    End Sub
    '
    ' ***** 形状関数計算
    '
    Public Sub ShapeFunc(ByVal kind As Integer, ByVal s As Double, ByVal t As Double, ByVal u As Double)

        ' Evaluates the 20 shape functions of the quadratic serendipity hexahedron at local (s, t,
        ' u) in [−1, 1]. kind > 0 also gives their derivatives.
        Dim a1, a2, a3 As Double
        Dim b1, b2, b3 As Double
        Dim c1, c2, c3 As Double

        a1 = 1.0 + s
        a2 = 1.0 - s * s
        a3 = 1.0 - s
        b1 = 1.0 + t
        b2 = 1.0 - t * t
        b3 = 1.0 - t
        c1 = 1.0 + u
        c2 = 1.0 - u * u
        c3 = 1.0 - u


        ' Corners 1, 3, 5 and 7 lie at u = +1 and corners 13, 15, 17 and 19 at u = −1. Example:
        ' node 1 sits at (−1, −1, +1), where 2·2·2·(1 + 1 + 1 − 2)/8 = 1.
        Shape(1) = a3 * b3 * c1 * (-s - t + u - 2.0) / 8.0
        Shape(2) = a2 * b3 * c1 / 4.0
        Shape(3) = a1 * b3 * c1 * (s - t + u - 2.0) / 8.0
        Shape(4) = a1 * b2 * c1 / 4.0
        Shape(5) = a1 * b1 * c1 * (s + t + u - 2.0) / 8.0
        Shape(6) = a2 * b1 * c1 / 4.0
        Shape(7) = a3 * b1 * c1 * (-s + t + u - 2.0) / 8.0
        Shape(8) = a3 * b2 * c1 / 4.0
        ' Nodes 9 to 12 are the mid-edge nodes at u = 0. The even nodes 2 to 8 and 14 to 20 are
        ' the mid-edge nodes of the u = +1 and u = −1 faces.
        Shape(9) = a3 * b3 * c2 / 4.0
        Shape(10) = a1 * b3 * c2 / 4.0
        Shape(11) = a1 * b1 * c2 / 4.0
        Shape(12) = a3 * b1 * c2 / 4.0
        Shape(13) = a3 * b3 * c3 * (-s - t - u - 2.0) / 8.0
        Shape(14) = a2 * b3 * c3 / 4.0
        Shape(15) = a1 * b3 * c3 * (s - t - u - 2.0) / 8.0
        Shape(16) = a1 * b2 * c3 / 4.0
        Shape(17) = a1 * b1 * c3 * (s + t - u - 2.0) / 8.0
        Shape(18) = a2 * b1 * c3 / 4.0
        Shape(19) = a3 * b1 * c3 * (-s + t - u - 2.0) / 8.0
        Shape(20) = a3 * b2 * c3 / 4.0

        If kind > 0 Then

            ' Derivatives by the product rule. Example: Ds(1) = b3·c1·(s + t − u + 1 + s)/8 comes
            ' from differentiating a3·(−s − t + u − 2).
            Ds(1) = b3 * c1 * (s + t - u + 1.0 + s) / 8.0
            Ds(2) = -b3 * c1 * s / 2.0
            Ds(3) = b3 * c1 * (s - t + u - 1.0 + s) / 8.0
            Ds(4) = b2 * c1 / 4.0
            Ds(5) = b1 * c1 * (s + t + u - 1.0 + s) / 8.0
            Ds(6) = -b1 * c1 * s / 2.0
            Ds(7) = b1 * c1 * (s - t - u + 1.0 + s) / 8.0
            Ds(8) = -b2 * c1 / 4.0
            Ds(9) = -b3 * c2 / 4.0
            Ds(10) = b3 * c2 / 4.0
            Ds(11) = b1 * c2 / 4.0
            Ds(12) = -b1 * c2 / 4.0
            Ds(13) = b3 * c3 * (s + t + u + 1.0 + s) / 8.0
            Ds(14) = -b3 * c3 * s / 2.0
            Ds(15) = b3 * c3 * (s - t - u - 1.0 + s) / 8.0
            Ds(16) = b2 * c3 / 4.0
            Ds(17) = b1 * c3 * (s + t - u - 1.0 + s) / 8.0
            Ds(18) = -b1 * c3 * s / 2.0
            Ds(19) = b1 * c3 * (s - t + u + 1.0 + s) / 8.0
            Ds(20) = -b2 * c3 / 4.0

            Dt(1) = a3 * c1 * (s + t - u + 1.0 + t) / 8.0
            Dt(2) = -a2 * c1 / 4.0
            Dt(3) = a1 * c1 * (-s + t - u + 1.0 + t) / 8.0
            Dt(4) = -a1 * c1 * t / 2.0
            Dt(5) = a1 * c1 * (s + t + u - 1.0 + t) / 8.0
            Dt(6) = a2 * c1 / 4.0
            Dt(7) = a3 * c1 * (-s + t + u - 1.0 + t) / 8.0
            Dt(8) = -a3 * c1 * t / 2.0
            Dt(9) = -a3 * c2 / 4.0
            Dt(10) = -a1 * c2 / 4.0
            Dt(11) = a1 * c2 / 4.0
            Dt(12) = a3 * c2 / 4.0
            Dt(13) = a3 * c3 * (s + t + u + 1.0 + t) / 8.0
            Dt(14) = -a2 * c3 / 4.0
            Dt(15) = a1 * c3 * (-s + t + u + 1.0 + t) / 8.0
            Dt(16) = -a1 * c3 * t / 2.0
            Dt(17) = a1 * c3 * (s + t - u - 1.0 + t) / 8.0
            Dt(18) = a2 * c3 / 4.0
            Dt(19) = a3 * c3 * (-s + t - u - 1.0 + t) / 8.0
            Dt(20) = -a3 * c3 * t / 2.0

            Du(1) = a3 * b3 * (-s - t + u - 1.0 + u) / 8.0
            Du(2) = a2 * b3 / 4.0
            Du(3) = a1 * b3 * (s - t + u - 1.0 + u) / 8.0
            Du(4) = a1 * b2 / 4.0
            Du(5) = a1 * b1 * (s + t + u - 1.0 + u) / 8.0
            Du(6) = a2 * b1 / 4.0
            Du(7) = a3 * b1 * (-s + t + u - 1.0 + u) / 8.0
            Du(8) = a3 * b2 / 4.0
            Du(9) = -a3 * b3 * u / 2.0
            Du(10) = -a1 * b3 * u / 2.0
            Du(11) = -a1 * b1 * u / 2.0
            Du(12) = -a3 * b1 * u / 2.0
            Du(13) = a3 * b3 * (s + t + u + 1.0 + u) / 8.0
            Du(14) = -a2 * b3 / 4.0
            Du(15) = a1 * b3 * (-s + t + u + 1.0 + u) / 8.0
            Du(16) = -a1 * b2 / 4.0
            Du(17) = a1 * b1 * (-s - t + u + 1.0 + u) / 8.0
            Du(18) = -a2 * b1 / 4.0
            Du(19) = a3 * b1 * (s - t + u + 1.0 + u) / 8.0
            Du(20) = -a3 * b2 / 4.0

        End If

    End Sub
    '
    ' *****  パート節点を追加したソート
    '
    Public Sub ShellSort2(ByVal kbuf() As Integer, ByRef kcbuf() As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)

        ' Renumbers the nodes by position. kcbuf(node) receives the node's rank after sorting by
        ' the three coordinates named in kbuf(1), kbuf(2) and kbuf(3).
        Dim i, j As Integer

        Dim nsort(Npoint) As Integer
        Dim work(Npoint) As Single


        ' The primary key always comes from the file coordinates Xdata, Ydata and Zdata. The
        ' tie-breaking keys come from the buffers passed in.
        Select Case kbuf(1)
            Case 1
                For j = 1 To Npoint
                    nsort(j) = j : work(j) = Xdata(j)
                Next
            Case 2
                For j = 1 To Npoint
                    nsort(j) = j : work(j) = Ydata(j)
                Next
            Case 3
                For j = 1 To Npoint
                    nsort(j) = j : work(j) = Zdata(j)
                Next
        End Select

        Call ShellSortStd(Npoint, nsort, work)

        ' Breaks ties in the primary key using the second and third keys.
        Call MiniSort2(kbuf, nsort, work, xbuf, ybuf, zbuf)

        ' Inverts the sorted list. Example: sorted nodes [3, 1, 2] give kcbuf(3) = 1, kcbuf(1) = 2
        ' and kcbuf(2) = 3.
        For i = 1 To Npoint
            kcbuf(nsort(i)) = i
        Next

    End Sub

    '
    ' ***** シェルソート標準 *****
    '
    Public Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)
        ' Ascending Shell sort of work(1..nx), moving nsort along with it. The result is not
        ' stable for equal keys.
        Dim j, i, k, m As Integer
        Dim w As Single

        m = nx
        Do While (m > 1)
            ' Gaps halve each pass. Example: nx = 10 gives gaps 5, 2 and 1, and the last pass is a
            ' plain insertion sort.
            m = m \ 2
            For j = m + 1 To nx
                w = work(j) : i = nsort(j) : k = j - m
                Do
                    ' Stops only at a strictly smaller key, so equal keys are shifted past one
                    ' another.
                    If (work(k) < w) Then Exit Do
                    work(k + m) = work(k) : nsort(k + m) = nsort(k) : k = k - m
                    If (k <= 0) Then Exit Do
                Loop
                work(k + m) = w : nsort(k + m) = i
            Next j
        Loop
    End Sub
    '
    ' *****  最少要素長さの取得
    '
    Public Sub SLengthCalc(ByRef ik As Integer, ByRef rlenmin As Single)

        ' Returns in rlenmin the smallest squared length over each element's corner-to-corner
        ' edges. ik must be 0 on entry so that the first edge seeds the minimum, and the caller
        ' takes the square root.
        Dim i, ia, ib, j, k, nsa, nsb As Integer
        Dim xd, yd, zd, rk As Single

        For i = 1 To Nelem
            For j = 1 To 2
                Select Case j
                    Case 1
                        nsa = 1 : nsb = 8
                    Case 2
                        nsa = 13 : nsb = 20

                End Select

                ' Walks corners 1, 3, 5 and 7, then 13, 15, 17 and 19, each linked to the next
                ' corner and wrapping back to the first. Mid-side nodes are skipped, so each edge
                ' is measured corner to corner.
                For k = nsa To nsb Step 2

                    ia = NNelem(i, k)
                    ib = k + 2

                    If ib > nsb Then

                        Select Case j
                            Case 1
                                ib = 1
                            Case 2
                                ib = 13
                            Case Else

                        End Select
                    End If
                    ib = NNelem(i, ib)

                    xd = Xdata(ia) - Xdata(ib)
                    yd = Ydata(ia) - Ydata(ib)
                    zd = Zdata(ia) - Zdata(ib)

                    rk = xd * xd + yd * yd + zd * zd

                    ' ik marks that rlenmin holds a real value, and the value carries over across
                    ' elements.
                    If ik = 0 Then
                        ik = 1 : rlenmin = rk
                    Else
                        If rk < rlenmin Then rlenmin = rk
                    End If
                Next
            Next

            ' The vertical edges join corner k to corner k + 12, for example 1–13 and 3–15.
            For k = 1 To 7 Step 2
                ia = NNelem(i, k)
                ib = NNelem(i, k + 12)
                xd = Xdata(ia) - Xdata(ib)
                yd = Ydata(ia) - Ydata(ib)
                zd = Zdata(ia) - Zdata(ib)

                rk = xd * xd + yd * yd + zd * zd

                If rk < rlenmin Then rlenmin = rk

            Next

        Next
    End Sub
    Public Sub StateCalc(ByVal kmat As Integer, ByRef coeff As Double, ByVal tempb As Double)

        ' Looks up a property of material kmat at level tempb by straight-line interpolation in
        ' the BMat/Rmyu table. A material with 0 divisions has a constant value.
        Dim i As Integer
        Dim kc As Integer
        Dim rs, rsa, rsb As Single

        ' A value of 0 divisions returns Rmyu(kmat, 0) for any tempb.
        If NMdiv(kmat) = 0 Then
            coeff = Rmyu(kmat, 0)
            Exit Sub
        Else
            For i = 1 To NMdiv(kmat)
                ' The first breakpoint at or above tempb picks the interval, so values below
                ' BMat(kmat, 0) are extended along the first interval. Example: BMat [0, 1, 2]
                ' with Rmyu [100, 80, 40] and tempb = 1.5 gives 80 + 0.5·(−40) = 60.
                If tempb <= BMat(kmat, i) Then
                    rs = BMat(kmat, i) - BMat(kmat, i - 1)
                    If rs = 0.0 Then
                        coeff = Rmyu(kmat, i - 1)
                    Else
                        rsa = Rmyu(kmat, i) - Rmyu(kmat, i - 1)
                        rsb = (tempb - BMat(kmat, i - 1)) * rsa / rs
                        coeff = Rmyu(kmat, i - 1) + rsb
                    End If

                    kc = 1
                    Exit For
                End If
            Next
        End If

        ' A tempb above the last breakpoint shows a message, and End stops the application.
        If kc = 0 Then
            MsgBox("材料番号" & Str(kmat) & "の物性区分をオーバーしました！", , "計算エラー")
            End
        End If

    End Sub
    '
    ' ***** 表面から単位法線ベクトル
    '
    Public Sub Surf2Vector(ByVal ie As Integer, ByVal k As Integer, ByRef dcos() As Double)

        ' Returns in dcos the unit vector from the centre of face k to the centre of the opposite
        ' face. It uses the element coordinates in XE, YE and ZE.
        Dim kp, ks, ns, i, j, nsurf As Integer
        Dim rx, ry, rz, rs As Double
        Dim kbuf(8) As Integer
        Dim xx(3) As Double
        Dim xm(3) As Double
        Dim dr(3) As Double

        '   ３角形２つの面のX,Y,Z成分の獲得

        For kp = 1 To 2

            ' Faces are paired 1–2, 3–4 and 5–6, so an odd k takes k + 1 as its opposite and an
            ' even k takes k − 1.
            If kp = 1 Then
                nsurf = k
            Else
                ks = k Mod 2
                If ks = 0 Then
                    nsurf = k - 1
                Else
                    nsurf = k + 1
                End If
            End If

            Call SurfaceCond(nsurf, ns, kbuf, dr)

            ' Corner weights of −1/4 and mid-side weights of 1/2 are the eight-node face shape
            ' functions at the face centre, so the sum is that centre point.
            For j = 1 To 8
                If j Mod 2 > 0 Then
                    rx = -0.25
                Else
                    rx = 0.5
                End If
                If kp = 1 Then
                    xx(1) += rx * XE(kbuf(j))
                    xx(2) += rx * YE(kbuf(j))
                    xx(3) += rx * ZE(kbuf(j))

                Else
                    xm(1) += rx * XE(kbuf(j))
                    xm(2) += rx * YE(kbuf(j))
                    xm(3) += rx * ZE(kbuf(j))
                End If

            Next

        Next

        ' xx and xm are fresh local arrays that start at zero on each call, so the sums hold only
        ' this call's faces.
        rx = 0.0
        For j = 1 To 3
            rs = xm(j) - xx(j)
            dcos(j) = rs
            rx += rs * rs
        Next

        rx = System.Math.Sqrt(rx)
        For j = 1 To 3
            dcos(j) = dcos(j) / rx
        Next

    End Sub
    '
    ' *****  面条件の設定
    '
    Public Sub SurfaceCond(ByVal kb As Integer, ByRef kind As Integer, ByRef kbuf() As Integer, ByRef gpos() As Double)

        ' For face kb, it lists the local positions of its eight nodes in cyclic order, says which
        ' local axis is fixed (1 u, 2 t, 3 s) and sets that axis of gpos to ±1. The other gpos
        ' entries are left as passed in.
        Dim i As Integer

        Select Case kb
            Case 1
                kind = 1 : gpos(3) = 1.0
                For i = 1 To 8
                    kbuf(i) = i
                Next
            Case 2
                kind = 1 : gpos(3) = -1.0
                kbuf(1) = 13 : kbuf(2) = 20 : kbuf(3) = 19 : kbuf(4) = 18
                kbuf(5) = 17 : kbuf(6) = 16 : kbuf(7) = 15 : kbuf(8) = 14
            Case 3
                kind = 2 : gpos(2) = -1.0
                kbuf(1) = 1 : kbuf(2) = 9 : kbuf(3) = 13 : kbuf(4) = 14
                kbuf(5) = 15 : kbuf(6) = 10 : kbuf(7) = 3 : kbuf(8) = 2
            Case 4
                kind = 2 : gpos(2) = 1.0
                kbuf(1) = 5 : kbuf(2) = 11 : kbuf(3) = 17 : kbuf(4) = 18
                kbuf(5) = 19 : kbuf(6) = 12 : kbuf(7) = 7 : kbuf(8) = 6
            Case 5
                kind = 3 : gpos(1) = 1.0
                kbuf(1) = 3 : kbuf(2) = 10 : kbuf(3) = 15 : kbuf(4) = 16
                kbuf(5) = 17 : kbuf(6) = 11 : kbuf(7) = 5 : kbuf(8) = 4
            Case 6
                kind = 3 : gpos(1) = -1.0
                kbuf(1) = 7 : kbuf(2) = 12 : kbuf(3) = 19 : kbuf(4) = 20
                kbuf(5) = 13 : kbuf(6) = 9 : kbuf(7) = 1 : kbuf(8) = 8
        End Select

    End Sub
    '
    ' *****  指定面の描画
    '
    Public Sub SurfaceDrawC(ByRef gr As System.Drawing.Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal kind As Integer)

        ' Paints the listed faces in list order with one colour per material, and adds node, face
        ' and element labels when they are switched on. It then labels the face picked by the
        ' mouse when its element lies in k1..k2.
        Dim ca As String
        Dim i, j, k, ke, ns, nsp, ne, kv As Integer
        Dim rxc, ryc As Single
        Dim rx, rxb, ry, ryb As Single
        Dim strfont As System.Drawing.Font
        Dim strfontb As System.Drawing.Font

        strfont = New Font("ＭＳ ゴシック", KnumSize)
        strfontb = New Font("ＭＳ ゴシック", KnumSb, FontStyle.Bold)

        If KindElem = 0 Then nsp = 8 : ne = 20

        ' SurfSort puts farther faces first, so painting in this order lets nearer faces cover the
        ' ones behind them.
        For i = 1 To NSdraw

            ke = KEorder(i) : ns = KSorder(i)


            If KindElem = 0 Then Call SurfaceSet(ke, ns, KsurfPoint)

            For j = 1 To nsp
                k = KsurfPoint(j)
                rx = Xscreen(k) : ry = Yscreen(k)

                Call XYCalc(rx, ry)

                Xdraw(j) = rx : Ydraw(j) = ry


            Next

            ' Colours repeat every seven materials, so material 8 is drawn in the same colour as
            ' material 1.
            k = (NumMat(ke) - 1) Mod 7

            Select Case k
                Case 0
                    Call PaintExe(gr, nsp, System.Drawing.Color.White, kind)
                Case 1
                    Call PaintExe(gr, nsp, System.Drawing.Color.LightBlue, kind)
                Case 2
                    Call PaintExe(gr, nsp, System.Drawing.Color.LightGreen, kind)
                Case 3
                    Call PaintExe(gr, nsp, System.Drawing.Color.LightCyan, kind)
                Case 4
                    Call PaintExe(gr, nsp, System.Drawing.Color.LightPink, kind)
                Case 5
                    Call PaintExe(gr, nsp, System.Drawing.Color.LightYellow, kind)
                Case 6
                    Call PaintExe(gr, nsp, System.Drawing.Color.LightGray, kind)
            End Select

            ' Labels appear only when KnumDisp is on. Each kind of label has its own switch.
            If KnumDisp > 0 Then

                rx = 0.0 : ry = 0.0

                For j = 1 To nsp
                    rx += Xdraw(j) : ry += Ydraw(j)
                    If KdispPNum > 0 Then
                        k = KsurfPoint(j)
                        rxc = Xdraw(j) : ryc = Ydraw(j)
                        ca = LTrim(Str(k))
                        gr.DrawString(ca, strfont, Brushes.Black, rxc, ryc)


                    End If
                Next

                If KdispSNum > 0 Then
                    rxc = rx / nsp : ryc = ry / nsp
                    ca = "(" & LTrim(Str(ns)) & ")"
                    gr.DrawString(ca, strfont, Brushes.Black, rxc, ryc)

                End If


                If KdispENum > 0 Then
                    rx = 0.0 : ry = 0.0
                    For j = 1 To ne
                        ns = NNelem(ke, j)
                        rxc = Xscreen(ns) : ryc = Yscreen(ns)

                        Call XYCalc(rxc, ryc)

                        rx += rxc : ry += ryc

                    Next
                    rxc = rx / ne : ryc = ry / ne
                    ca = LTrim(Str(ke))
                    gr.DrawString(ca, strfontb, Brushes.Black, rxc, ryc)

                End If


            End If
        Next
        ' The picked face is labelled even when KnumDisp is off, but only if it is still in the
        ' face list.
        If k1 <= KmouseElem And KmouseElem <= k2 Then
            k = 0
            For i = 1 To NSdraw

                ke = KEorder(i) : ns = KSorder(i)

                If ke = KmouseElem And ns = KmouseSurf Then
                    k = 1 : Exit For
                End If
            Next

            If k > 0 Then

                If KindElem = 0 Then Call SurfaceSet(ke, ns, KsurfPoint)

                For j = 1 To nsp
                    k = KsurfPoint(j)
                    rx = Xscreen(k) : ry = Yscreen(k)

                    Call XYCalc(rx, ry)

                    Xdraw(j) = rx : Ydraw(j) = ry


                Next

                rx = 0.0 : ry = 0.0

                For j = 1 To nsp
                    rx += Xdraw(j) : ry += Ydraw(j)
                    k = KsurfPoint(j)
                    rxc = Xdraw(j) : ryc = Ydraw(j)
                    ca = LTrim(Str(k))
                    gr.DrawString(ca, strfont, Brushes.Black, rxc, ryc)

                Next

                rxc = rx / nsp : ryc = ry / nsp
                ca = "(" & LTrim(Str(ns)) & ")"
                gr.DrawString(ca, strfont, Brushes.Black, rxc, ryc)

                rx = 0.0 : ry = 0.0
                For j = 1 To ne
                    ns = NNelem(ke, j)
                    rxc = Xscreen(ns) : ryc = Yscreen(ns)

                    Call XYCalc(rxc, ryc)

                    rx += rxc : ry += ryc

                Next
                rxc = rx / ne : ryc = ry / ne
                ca = LTrim(Str(ke))
                gr.DrawString(ca, strfontb, Brushes.Black, rxc, ryc)

            End If
        End If

    End Sub
    '
    ' ***** 面節点の設定
    '
    Public Sub SurfaceSet(ByVal ib As Integer, ByVal kb As Integer, ByRef kbuf() As Integer)

        ' Copies the eight node numbers of face kb of element ib into kbuf, starting at a corner
        ' and alternating corner and mid-side nodes. Two neighbouring elements list their shared
        ' face in opposite directions, which is what the matching routines compare.
        Select Case kb
            Case 1
                kbuf(1) = NNelem(ib, 1) : kbuf(2) = NNelem(ib, 2) : kbuf(3) = NNelem(ib, 3) : kbuf(4) = NNelem(ib, 4)
                kbuf(5) = NNelem(ib, 5) : kbuf(6) = NNelem(ib, 6) : kbuf(7) = NNelem(ib, 7) : kbuf(8) = NNelem(ib, 8)
            Case 2
                kbuf(1) = NNelem(ib, 13) : kbuf(2) = NNelem(ib, 20) : kbuf(3) = NNelem(ib, 19) : kbuf(4) = NNelem(ib, 18)
                kbuf(5) = NNelem(ib, 17) : kbuf(6) = NNelem(ib, 16) : kbuf(7) = NNelem(ib, 15) : kbuf(8) = NNelem(ib, 14)
            Case 3
                kbuf(1) = NNelem(ib, 1) : kbuf(2) = NNelem(ib, 9) : kbuf(3) = NNelem(ib, 13) : kbuf(4) = NNelem(ib, 14)
                kbuf(5) = NNelem(ib, 15) : kbuf(6) = NNelem(ib, 10) : kbuf(7) = NNelem(ib, 3) : kbuf(8) = NNelem(ib, 2)
            Case 4
                kbuf(1) = NNelem(ib, 5) : kbuf(2) = NNelem(ib, 11) : kbuf(3) = NNelem(ib, 17) : kbuf(4) = NNelem(ib, 18)
                kbuf(5) = NNelem(ib, 19) : kbuf(6) = NNelem(ib, 12) : kbuf(7) = NNelem(ib, 7) : kbuf(8) = NNelem(ib, 6)
            Case 5
                kbuf(1) = NNelem(ib, 3) : kbuf(2) = NNelem(ib, 10) : kbuf(3) = NNelem(ib, 15) : kbuf(4) = NNelem(ib, 16)
                kbuf(5) = NNelem(ib, 17) : kbuf(6) = NNelem(ib, 11) : kbuf(7) = NNelem(ib, 5) : kbuf(8) = NNelem(ib, 4)
            Case 6
                kbuf(1) = NNelem(ib, 7) : kbuf(2) = NNelem(ib, 12) : kbuf(3) = NNelem(ib, 19) : kbuf(4) = NNelem(ib, 20)
                kbuf(5) = NNelem(ib, 13) : kbuf(6) = NNelem(ib, 9) : kbuf(7) = NNelem(ib, 1) : kbuf(8) = NNelem(ib, 8)
        End Select

    End Sub
    '
    ' *****  面一致チェック
    '
    Public Sub SurfCheck(ByRef kh As Integer, ByVal kbuf() As Integer, ByVal kbbuf() As Integer)

        ' kh = 1 when kbbuf holds the nodes of kbuf in reverse cyclic order, starting anywhere.
        ' Otherwise kh = 0.
        Dim ncc As Integer
        Dim i, j, k, nc As Integer
        Dim lbuf(8) As Integer

        If KindElem = 0 Then nc = 8

        kh = 0


        ' lbuf is kbuf reversed, so the match becomes a forward comparison starting where lbuf(1)
        ' appears in kbbuf.
        k = 0
        For i = nc To 1 Step -1
            k += 1
            lbuf(k) = kbuf(i)
        Next

        ncc = lbuf(1)

        ' Positions 2 to nc−1 are checked after the start, which leaves the last node position
        ' unchecked.
        For i = 1 To nc
            If ncc = kbbuf(i) Then
                k = i
                For j = 2 To nc - 1
                    k += 1
                    If k > nc Then k -= nc
                    If lbuf(j) <> kbbuf(k) Then
                        kh = -1 : Exit For
                    End If
                Next

                If kh = 0 Then
                    kh = 1
                Else
                    kh = 0
                End If
            End If
        Next

    End Sub
    '
    ' *****  境界面が重なるか否かのチェック
    '
    ' === 2008/10/06  VB2005対応
    '
    Public Sub SurfPileCheck(ByVal nb As Integer)

        ' Among the faces flagged in KAppSide, removes any face that overlaps another on screen
        ' and lies farther from the eye. Survivors keep their flag. nb must be at least the number
        ' of flagged faces.
        Dim i, j, k, kc, kp, ki, jp, jc, nc As Integer
        Dim ie, ns As Integer
        Dim ip, ic As Integer
        Dim acbuf(8) As Integer
        Dim kbuf(nb) As Integer
        Dim kbufb(nb) As Integer

        Dim xbuf(8), ybuf(8) As Single
        Dim xbd(2), ybd(2) As Single
        Dim xbufb(8), ybufb(8) As Single
        Dim xbdb(2), ybdb(2) As Single
        Dim epsA, epsB, epsAb, epsBb As Single


        If KindElem = 0 Then nc = 8

        ' Collects the flagged faces in list order. A slot of kbuf is set to 0 later when its face
        ' is dropped.
        k = 0
        For i = 1 To NSdraw
            ie = KEorder(i) : ns = KSorder(i)

            If KAppSide(ie, ns) > 0 Then
                k += 1 : kbuf(k) = ie : kbufb(k) = ns

            End If
        Next

        For i = 1 To k
            ie = kbuf(i)

            If ie > 0 Then
                '
                ' *****  表面座標の設定
                '
                ns = kbufb(i)
                If KindElem = 0 Then Call SurfaceSet(ie, ns, KsurfPoint)

                For kp = 1 To nc
                    kc = KsurfPoint(kp)
                    xbuf(kp) = Xscreen(kc)
                    ybuf(kp) = Yscreen(kc)

                Next

                Call AxisCheckSet(nc, xbd, ybd, xbuf, ybuf)

                ' The tolerance is 0.1% of the face's larger screen extent, and its square serves
                ' as the area threshold for AreaCheck.
                epsA = xbd(2) - xbd(1)
                epsB = ybd(2) - ybd(1)
                If epsB > epsA Then epsA = epsB
                epsAb = 0.001 * epsA
                epsBb = epsAb * epsAb

                For j = i + 1 To k
                    jp = kbuf(j)
                    If jp > 0 Then
                        ns = kbufb(j)

                        If KindElem = 0 Then Call SurfaceSet(jp, ns, acbuf)

                        For ic = 1 To nc
                            kp = acbuf(ic)
                            xbufb(ic) = Xscreen(kp)
                            ybufb(ic) = Yscreen(kp)

                        Next

                        Call AxisCheckSet(nc, xbdb, ybdb, xbufb, ybufb)

                        ' A cheap bounding-box test first. Only boxes that clearly overlap go on
                        ' to the vertex-in-polygon test.
                        Call RangeCheck(ip, epsAb, xbd, xbdb, ybd, ybdb)

                        If ip = 0 Then

                            ' Overlap counts only when a vertex of face i lies inside face j.
                            Call AreaCheck(ip, nc, epsBb, xbuf, xbufb, ybuf, ybufb)

                            If ip > 0 Then
                                ' KsurfPoint still holds face i, so ic = 0 means face i is nearer
                                ' and face j is dropped. Otherwise face i is dropped and its
                                ' remaining comparisons are skipped.
                                Call DistComp(ic, acbuf)
                                If ic = 0 Then
                                    KAppSide(jp, kbufb(j)) = 0
                                    kbuf(j) = 0
                                Else
                                    KAppSide(ie, kbufb(i)) = 0
                                    kbuf(i) = 0
                                    Exit For

                                End If
                            End If
                        End If
                    End If

                Next

            End If
        Next


    End Sub
    '
    ' *****   境界候補面の並べ替え
    '
    Public Sub SurfSort(ByVal k1 As Integer, ByVal k2 As Integer)

        ' Lists the faces of the drawn elements k1 to k2 that are still marked 0 in KSelem, then
        ' orders them with the farthest from the eye first, for painting.
        Dim i, j, k, ie, ns, ip, ks, ne, ns9 As Integer
        Dim kbuf(8) As Integer
        Dim ic As Integer

        If KindElem = 0 Then
            ne = 6
            ns9 = 8
        End If

        '   開始面数の把握

        NSdraw = 0
        ' A first pass counts the faces so that KEorder and KSorder can be sized exactly.
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To ne
                    If KSelem(i, j) = 0 Then NSdraw += 1
                Next
            End If
        Next

        ReDim KEorder(NSdraw)
        ReDim KSorder(NSdraw)

        ic = 0
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                For j = 1 To ne
                    If KSelem(i, j) = 0 Then
                        ic += 1 : KEorder(ic) = i : KSorder(ic) = j
                    End If
                Next
            End If
        Next

        ' Selection by swapping. Whenever a later face is farther than the face at position i, the
        ' two change places, so position i ends up holding the farthest face DistComp found.
        For i = 1 To NSdraw - 1

            ie = KEorder(i) : ks = KSorder(i)

            If KindElem = 0 Then Call SurfaceSet(ie, ks, KsurfPoint)

            For j = i + 1 To NSdraw

                ip = KEorder(j) : ns = KSorder(j)

                If KindElem = 0 Then Call SurfaceSet(ip, ns, kbuf)
                ' DistComp compares the face at position i, held in KsurfPoint, with face j.
                Call DistComp(ic, kbuf)

                If ic = 0 Then
                    KEorder(i) = ip : KSorder(i) = ns
                    KEorder(j) = ie : KSorder(j) = ks
                    ie = ip
                    ks = ns
                    ' After a swap, KsurfPoint is reloaded with the new face at position i,
                    ' because DistComp reads it as the reference.
                    For k = 1 To ns9
                        KsurfPoint(k) = kbuf(k)
                    Next
                End If

            Next

        Next

    End Sub
    '
    ' *****  上２限のファイルをインプット
    '
    Public Sub TmpFileIn()

        ' Restores Fm and Fy from two lines. A missing file leaves both unchanged.
        Dim msg As String

        msg = DirOpen & "\EleMag3D.tmp"

        Try
            Dim outbase As System.IO.StreamReader
            outbase = New System.IO.StreamReader(msg)
            Fm = outbase.ReadLine
            Fy = outbase.ReadLine
            outbase.Close()

        Catch ex As Exception

        End Try

    End Sub
    '
    ' *****  上２限のファイルをアウトプット
    '
    Public Sub TmpFileOut()

        ' Saves Fm and Fy, one per line, replacing the previous file.
        Dim msg As String

        msg = DirOpen & "\EleMag3D.tmp"

        '
        ' 22/04/07
        '
        Dim outbase As System.IO.StreamWriter
        outbase = New System.IO.StreamWriter(msg)

        outbase.WriteLine(Fm)
        outbase.WriteLine(Fy)
        outbase.Close()


    End Sub
    Public Sub TimCal(ByRef ktim As Integer, ByRef timn As String)

        ' With ktim of 0 or less it records the start time. Otherwise it formats the time since
        ' then as hours, minutes and seconds in timn.
        Dim tim As System.DateTime
        Dim rhour, rmin, rsec, rtimes As Single
        Dim kday As Integer

        tim = System.DateTime.Now

        If ktim > 0 Then
            ' Example: 3725 s gives 1 h, then 125 s remaining, then 2 min and 5 s.
            rtimes = DateDiff(DateInterval.Second, Timst, tim)
            rhour = Int(rtimes / 3600)
            rtimes = rtimes - rhour * 3600
            rmin = Int(rtimes / 60)
            rtimes = Int(rtimes - rmin * 60)

            timn = Str(rhour) & "h" & Str(rmin) & "min" & Str(rtimes) & "s"

        Else
            Timst = tim
        End If

    End Sub
    '
    ' *****  時間変換
    '
    '
    Public Sub TimConv(ByRef tima As String, ByVal rsec As Single)

        ' Formats rsec as hours, minutes and seconds. One is added to the remaining seconds before
        ' rounding. Example: 3725 gives 1 h, 2 min and 6 s.
        Dim hour, min, rsecb As Single

        hour = Int(rsec / 3600)
        rsec = rsec - hour * 3600

        min = Int(rsec / 60)
        rsec = CInt(rsec + 1 - min * 60)

        tima = Str(hour) & "h" & Str(min) & "min" & Str(rsec) & "s"


    End Sub
    '
    ' *****  時間差計算
    '
    Public Function TimeLap(ByVal date1 As DateTime, ByVal date2 As DateTime) As Single

        ' Returns the seconds from date1 to date2, including milliseconds, from the time of day
        ' only. A different calendar date adds exactly one day, however many days apart the dates
        ' are.
        Dim R_time1 As Single
        Dim R_time2 As Single
        Dim ry_time As Single
        Dim ddate As Single


        ddate = 0.0

        ' Example: 23:59:50 to 00:00:10 on the next day gives 10 + 86400 − 86390 = 20.
        If (date1.Date <> date2.Date) Then
            ddate = 86400.0 '24 * 3600
        End If

        R_time1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        R_time1 += 0.001 * date1.Millisecond

        R_time2 = 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        R_time2 = R_time2 + 0.001 * date2.Millisecond
        R_time2 += ddate

        ry_time = R_time2 - R_time1

        TimeLap = ry_time


    End Function
    '
    '   3x3行列交換および座標変換マトリクスによる交換
    '
    Public Sub TmatMulti(ByRef tr1buf(,) As Single, ByRef tr2buf(,) As Single)

        Dim i, j, k As Integer
        Dim rs As Single

        Dim trbase(4, 4) As Single

        '   一時保管

        For i = 1 To 4
            ' tr2buf becomes tr2buf times tr1buf, with the old tr2buf on the left. The copy is
            ' needed because tr2buf is overwritten while it is still being read.
            For j = 1 To 4
                trbase(i, j) = tr2buf(i, j)
            Next
        Next

        '   交換

        For i = 1 To 4

            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += trbase(i, k) * tr1buf(k, j)
                Next
                tr2buf(i, j) = rs

            Next
        Next

    End Sub

    '   変換マトリックスの計算  22/10/17
    '
    Public Sub TmatrixCalA(ByVal xs As Single, ByVal ys As Single, ByVal zs As Single, ByVal xr As Single, ByVal yr As Single, ByVal zr As Single)

        ' Builds TransMat = S·Rx·Ry·Rz from a translation and three angles in degrees. Applied to
        ' a point, the Z rotation acts first, then Y, then X, then the translation.
        Dim i, j, k As Integer
        Dim rad, rs, rc, ra, rb, rd As Single
        Dim TransMatS(4, 4) As Single
        Dim TransMatR(4, 4) As Single
        Dim TransMatT(4, 4) As Single
        Dim TransMatU(4, 4) As Single

        ' Recreating TransMat clears it before the products are stored.
        ReDim TransMat(4, 4)

        rad = Pai / 180.0

        ra = xr * rad : rb = yr * rad : rd = zr * rad

        For i = 1 To 4
            TransMatS(i, i) = 1.0
        Next

        ' The translation sits in column 4 of an identity matrix.
        TransMatS(1, 4) = xs : TransMatS(2, 4) = ys : TransMatS(3, 4) = zs

        rs = Math.Cos(ra) : rc = Math.Sin(ra)


        TransMatR(1, 1) = 1.0
        TransMatR(2, 2) = rs : TransMatR(2, 3) = -rc
        TransMatR(3, 2) = rc : TransMatR(3, 3) = rs
        TransMatR(4, 4) = 1.0

        rs = Math.Cos(rb) : rc = Math.Sin(rb)

        TransMatT(1, 1) = rs : TransMatT(1, 3) = rc
        TransMatT(2, 2) = 1.0
        TransMatT(3, 1) = -rc : TransMatT(3, 3) = rs
        TransMatT(4, 4) = 1.0

        rs = Math.Cos(rd) : rc = Math.Sin(rd)

        TransMatU(1, 1) = rs : TransMatU(1, 2) = -rc
        TransMatU(2, 1) = rc : TransMatU(2, 2) = rs
        TransMatU(3, 3) = 1.0
        TransMatU(4, 4) = 1.0

        '       ＳｘＲx


        For i = 1 To 4
            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMatS(i, k) * TransMatR(k, j)
                Next
                TransMat(i, j) = rs

            Next
        Next

        '       *Ry

        For i = 1 To 4

            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMat(i, k) * TransMatT(k, j)
                Next
                TransMatS(i, j) = rs

            Next
        Next

        '       *Rz


        For i = 1 To 4

            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMatS(i, k) * TransMatU(k, j)
                Next
                TransMat(i, j) = rs

            Next
        Next

    End Sub
    '
    '   逆回転座標変換マトリックスの計算
    '
    Public Sub TmatrixCalD(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)

        ' Builds the rotation Rx·Ry·Rz into trbuf from angles in degrees, with no translation.
        ' trbuf must be at least 4x4.
        Dim i, j, k As Integer
        Dim rad, rs, rc, ra, rb, rd As Single
        Dim TransMatG(4, 4) As Single
        Dim TransMatR(4, 4) As Single
        Dim TransMatT(4, 4) As Single
        Dim TransMatU(4, 4) As Single

        rad = Pai / 180.0 : ra = xr * rad : rb = yr * rad : rd = zr * rad


        For i = 1 To 4
            TransMatG(i, i) = 1.0
        Next


        rs = Math.Cos(ra) : rc = Math.Sin(ra)

        TransMatR(1, 1) = 1.0
        TransMatR(2, 2) = rs : TransMatR(2, 3) = -rc
        TransMatR(3, 2) = rc : TransMatR(3, 3) = rs
        TransMatR(4, 4) = 1.0

        rs = Math.Cos(rb) : rc = Math.Sin(rb)

        TransMatT(1, 1) = rs : TransMatT(1, 3) = rc
        TransMatT(2, 2) = 1.0
        TransMatT(3, 1) = -rc : TransMatT(3, 3) = rs
        TransMatT(4, 4) = 1.0

        rs = Math.Cos(rd) : rc = Math.Sin(rd)

        TransMatU(1, 1) = rs : TransMatU(1, 2) = -rc
        TransMatU(2, 1) = rc : TransMatU(2, 2) = rs
        TransMatU(3, 3) = 1.0
        TransMatU(4, 4) = 1.0

        '  *Rx

        For i = 1 To 4
            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMatG(i, k) * TransMatR(k, j)
                Next
                trbuf(i, j) = rs

            Next
        Next

        '  *RxRy

        For i = 1 To 4

            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += trbuf(i, k) * TransMatT(k, j)
                Next
                TransMatG(i, j) = rs

            Next
        Next

        '  *RxRy*Rz

        For i = 1 To 4
            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMatG(i, k) * TransMatU(k, j)
                Next
                trbuf(i, j) = rs

            Next
        Next

    End Sub
    '
    '   投影面逆変換マトリックスの計算  2021/4/21
    '
    Public Sub TmatrixCalE(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)

        ' Builds the same product shape as TmatrixCalD, but each rotation matrix is transposed,
        ' which is the same as using the negated angles. The order stays X, then Y, then Z.
        Dim i, j, k As Integer
        Dim rad, rs, rc, ra, rb, rd As Single
        Dim TransMatG(4, 4) As Single
        Dim TransMatR(4, 4) As Single
        Dim TransMatT(4, 4) As Single
        Dim TransMatU(4, 4) As Single

        rad = Pai / 180.0 : ra = xr * rad : rb = yr * rad : rd = zr * rad


        For i = 1 To 4
            TransMatG(i, i) = 1.0
        Next


        rs = Math.Cos(ra) : rc = Math.Sin(ra)

        TransMatR(1, 1) = 1.0
        ' The sine terms swap sign compared with TmatrixCalD.
        TransMatR(2, 2) = rs : TransMatR(2, 3) = rc
        TransMatR(3, 2) = -rc : TransMatR(3, 3) = rs
        TransMatR(4, 4) = 1.0

        rs = Math.Cos(rb) : rc = Math.Sin(rb)

        TransMatT(1, 1) = rs : TransMatT(1, 3) = -rc
        TransMatT(2, 2) = 1.0
        TransMatT(3, 1) = rc : TransMatT(3, 3) = rs
        TransMatT(4, 4) = 1.0

        rs = Math.Cos(rd) : rc = Math.Sin(rd)

        TransMatU(1, 1) = rs : TransMatU(1, 2) = rc
        TransMatU(2, 1) = -rc : TransMatU(2, 2) = rs
        TransMatU(3, 3) = 1.0
        TransMatU(4, 4) = 1.0

        '  *Rx

        For i = 1 To 4
            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMatG(i, k) * TransMatR(k, j)
                Next
                trbuf(i, j) = rs

            Next
        Next

        '  *RxRy

        For i = 1 To 4

            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += trbuf(i, k) * TransMatT(k, j)
                Next
                TransMatG(i, j) = rs

            Next
        Next

        '  *RxRy*Rz

        For i = 1 To 4
            For j = 1 To 4
                rs = 0.0
                For k = 1 To 4
                    rs += TransMatG(i, k) * TransMatU(k, j)
                Next
                trbuf(i, j) = rs

            Next
        Next

    End Sub
    '
    '   ステップⅦA変換係数の代替
    '
    Public Sub TrSet(ByRef tr(,) As Single)

        ' Writes fixed coefficients into tr, with rows 1 to 20 and columns 1 to 27. Each case of j
        ' spreads one constant over a symmetric set of positions. Entries not named keep their
        ' previous values.
        Dim i, j As Integer
        Dim rs As Single

        For i = 1 To 2
            For j = 1 To 27
                If i = 1 Then
                    Select Case j
                        ' These column numbers have no constant of their own on the first pass.
                        Case 6, 8, 9, 10, 11, 12, 15

                        Case 1
                            rs = -0.1255884
                            tr(1, 1) = rs : tr(1, 9) = rs : tr(1, 21) = rs
                            tr(3, 3) = rs : tr(3, 19) = rs : tr(3, 27) = rs
                            tr(5, 9) = rs : tr(5, 21) = rs : tr(5, 25) = rs
                            tr(7, 3) = rs : tr(7, 7) = rs : tr(7, 27) = rs
                            tr(13, 3) = rs : tr(13, 7) = rs : tr(13, 19) = rs
                            tr(15, 1) = rs : tr(15, 21) = rs : tr(15, 25) = rs
                            tr(17, 7) = rs : tr(17, 19) = rs : tr(17, 27) = rs
                            tr(19, 1) = rs : tr(19, 9) = rs : tr(19, 25) = rs
                        Case 2
                            rs = -0.3124648
                            tr(1, 2) = rs : tr(1, 6) = rs : tr(1, 12) = rs
                            tr(3, 12) = rs : tr(3, 20) = rs : tr(3, 24) = rs
                            tr(5, 18) = rs : tr(5, 24) = rs : tr(5, 26) = rs
                            tr(7, 6) = rs : tr(7, 8) = rs : tr(7, 18) = rs
                            tr(13, 2) = rs : tr(13, 4) = rs : tr(13, 10) = rs
                            tr(15, 10) = rs : tr(15, 20) = rs : tr(15, 22) = rs
                            tr(17, 16) = rs : tr(17, 22) = rs : tr(17, 26) = rs
                            tr(19, 4) = rs : tr(19, 8) = rs : tr(19, 16) = rs
                        Case 3
                            rs = 2.374992
                            tr(1, 3) = rs : tr(3, 21) = rs : tr(5, 27) = rs : tr(7, 9) = rs
                            tr(13, 1) = rs : tr(15, 19) = rs : tr(17, 25) = rs : tr(19, 7) = rs
                        Case 4
                            rs = 0.3148157
                            tr(1, 4) = rs : tr(1, 8) = rs : tr(1, 10) = rs
                            tr(1, 18) = rs : tr(1, 20) = rs : tr(1, 24) = rs
                            tr(3, 2) = rs : tr(3, 6) = rs : tr(3, 10) = rs
                            tr(3, 18) = rs : tr(3, 22) = rs : tr(3, 26) = rs
                            tr(5, 6) = rs : tr(5, 8) = rs : tr(5, 12) = rs
                            tr(5, 16) = rs : tr(5, 20) = rs : tr(5, 22) = rs
                            tr(7, 2) = rs : tr(7, 4) = rs : tr(7, 12) = rs
                            tr(7, 16) = rs : tr(7, 24) = rs : tr(7, 26) = rs
                            tr(13, 6) = rs : tr(13, 8) = rs : tr(13, 12) = rs
                            tr(13, 16) = rs : tr(13, 20) = rs : tr(13, 22) = rs
                            tr(15, 2) = rs : tr(15, 4) = rs : tr(15, 12) = rs
                            tr(15, 16) = rs : tr(15, 24) = rs : tr(15, 26) = rs
                            tr(17, 4) = rs : tr(17, 8) = rs : tr(17, 10) = rs
                            tr(17, 18) = rs : tr(17, 20) = rs : tr(17, 24) = rs
                            tr(19, 2) = rs : tr(19, 6) = rs : tr(19, 10) = rs
                            tr(19, 18) = rs : tr(19, 22) = rs : tr(19, 26) = rs
                        Case 5
                            rs = -0.4882397
                            tr(1, 5) = rs : tr(1, 11) = rs : tr(1, 15) = rs
                            tr(3, 11) = rs : tr(3, 15) = rs : tr(3, 23) = rs
                            tr(5, 15) = rs : tr(5, 17) = rs : tr(5, 23) = rs
                            tr(7, 5) = rs : tr(7, 15) = rs : tr(7, 17) = rs
                            tr(13, 5) = rs : tr(13, 11) = rs : tr(13, 13) = rs
                            tr(15, 11) = rs : tr(15, 13) = rs : tr(15, 23) = rs
                            tr(17, 13) = rs : tr(17, 17) = rs : tr(17, 23) = rs
                            tr(19, 5) = rs : tr(19, 13) = rs : tr(19, 17) = rs
                        Case 7
                            rs = -0.1614496
                            tr(1, 7) = rs : tr(1, 19) = rs : tr(1, 27) = rs
                            tr(3, 1) = rs : tr(3, 9) = rs : tr(3, 25) = rs
                            tr(5, 3) = rs : tr(5, 7) = rs : tr(5, 19) = rs
                            tr(7, 1) = rs : tr(7, 21) = rs : tr(7, 25) = rs
                            tr(13, 9) = rs : tr(13, 21) = rs : tr(13, 25) = rs
                            tr(15, 3) = rs : tr(15, 7) = rs : tr(15, 27) = rs
                            tr(17, 1) = rs : tr(17, 9) = rs : tr(17, 21) = rs
                            tr(19, 3) = rs : tr(19, 19) = rs : tr(19, 27) = rs
                        Case 13
                            rs = 0.2289803
                            tr(1, 13) = rs : tr(1, 17) = rs : tr(1, 23) = rs
                            tr(3, 5) = rs : tr(3, 13) = rs : tr(3, 17) = rs
                            tr(5, 5) = rs : tr(5, 11) = rs : tr(5, 13) = rs
                            tr(7, 11) = rs : tr(7, 13) = rs : tr(7, 23) = rs
                            tr(13, 15) = rs : tr(13, 17) = rs : tr(13, 23) = rs
                            tr(15, 5) = rs : tr(15, 15) = rs : tr(15, 17) = rs
                            tr(17, 5) = rs : tr(17, 11) = rs : tr(17, 15) = rs
                            tr(19, 11) = rs : tr(19, 15) = rs : tr(19, 23) = rs
                        Case 14
                            rs = -0.2962959
                            tr(1, 14) = rs : tr(3, 14) = rs : tr(5, 14) = rs : tr(7, 14) = rs
                            tr(13, 14) = rs : tr(15, 14) = rs : tr(17, 14) = rs : tr(19, 14) = rs
                        Case 16
                            rs = -0.16902
                            tr(1, 16) = rs : tr(1, 22) = rs : tr(1, 26) = rs
                            tr(3, 4) = rs : tr(3, 8) = rs : tr(3, 16) = rs
                            tr(5, 2) = rs : tr(5, 4) = rs : tr(5, 10) = rs
                            tr(7, 10) = rs : tr(7, 20) = rs : tr(7, 22) = rs
                            tr(13, 18) = rs : tr(13, 24) = rs : tr(13, 26) = rs
                            tr(15, 6) = rs : tr(15, 8) = rs : tr(15, 18) = rs
                            tr(17, 2) = rs : tr(17, 6) = rs : tr(17, 12) = rs
                            tr(19, 12) = rs : tr(19, 20) = rs : tr(19, 24) = rs
                        Case 25
                            rs = 0.1157502
                            tr(1, 25) = rs : tr(3, 7) = rs : tr(5, 1) = rs
                            tr(7, 19) = rs : tr(13, 27) = rs : tr(15, 9) = rs
                            tr(17, 3) = rs : tr(19, 21) = rs
                    End Select


                Else
                    ' The second pass writes the rows 2, 4, 6, 8, 9 to 12, 14, 16, 18 and 20. The
                    ' first pass wrote the rows 1, 3, 5, 7, 13, 15, 17 and 19.
                    Select Case j
                        Case 1
                            rs = 0.1111112
                            tr(2, 1) = rs : tr(2, 9) = rs : tr(2, 19) = rs : tr(2, 27) = rs
                            tr(4, 3) = rs : tr(4, 9) = rs : tr(4, 19) = rs : tr(4, 25) = rs
                            tr(6, 3) = rs : tr(6, 21) = rs : tr(6, 7) = rs : tr(6, 25) = rs
                            tr(8, 1) = rs : tr(8, 7) = rs : tr(8, 21) = rs : tr(8, 27) = rs
                            tr(9, 7) = rs : tr(9, 9) = rs : tr(9, 19) = rs : tr(9, 21) = rs
                            tr(10, 1) = rs : tr(10, 3) = rs : tr(10, 25) = rs : tr(10, 27) = rs
                            tr(11, 7) = rs : tr(11, 9) = rs : tr(11, 19) = rs : tr(11, 21) = rs
                            tr(12, 1) = rs : tr(12, 3) = rs : tr(12, 25) = rs : tr(12, 27) = rs
                            tr(14, 3) = rs : tr(14, 21) = rs : tr(14, 7) = rs : tr(14, 25) = rs
                            tr(16, 1) = rs : tr(16, 7) = rs : tr(16, 21) = rs : tr(16, 27) = rs
                            tr(18, 1) = rs : tr(18, 19) = rs : tr(18, 9) = rs : tr(18, 27) = rs
                            tr(20, 3) = rs : tr(20, 9) = rs : tr(20, 19) = rs : tr(20, 25) = rs
                        Case 2
                            rs = -0.2707217
                            tr(2, 2) = rs : tr(2, 20) = rs : tr(2, 6) = rs : tr(2, 24) = rs
                            tr(4, 12) = rs : tr(4, 18) = rs : tr(4, 20) = rs : tr(4, 26) = rs
                            tr(6, 6) = rs : tr(6, 24) = rs : tr(6, 8) = rs : tr(6, 26) = rs
                            tr(8, 2) = rs : tr(8, 8) = rs : tr(8, 12) = rs : tr(8, 18) = rs
                            tr(9, 4) = rs : tr(9, 6) = rs : tr(9, 10) = rs : tr(9, 12) = rs
                            tr(10, 10) = rs : tr(10, 12) = rs : tr(10, 22) = rs : tr(10, 24) = rs
                            tr(11, 16) = rs : tr(11, 18) = rs : tr(11, 22) = rs : tr(11, 24) = rs
                            tr(12, 4) = rs : tr(12, 6) = rs : tr(12, 16) = rs : tr(12, 18) = rs
                            tr(14, 2) = rs : tr(14, 20) = rs : tr(14, 4) = rs : tr(14, 22) = rs
                            tr(16, 10) = rs : tr(16, 16) = rs : tr(16, 20) = rs : tr(16, 26) = rs
                            tr(18, 4) = rs : tr(18, 22) = rs : tr(18, 8) = rs : tr(18, 26) = rs
                            tr(20, 2) = rs : tr(20, 8) = rs : tr(20, 10) = rs : tr(20, 16) = rs
                        Case 3
                            rs = 0.3262776
                            tr(2, 3) = rs : tr(2, 21) = rs
                            tr(4, 21) = rs : tr(4, 27) = rs
                            tr(6, 9) = rs : tr(6, 27) = rs
                            tr(8, 3) = rs : tr(8, 9) = rs
                            tr(9, 1) = rs : tr(9, 3) = rs
                            tr(10, 19) = rs : tr(10, 21) = rs
                            tr(11, 25) = rs : tr(11, 27) = rs
                            tr(12, 7) = rs : tr(12, 9) = rs
                            tr(14, 1) = rs : tr(14, 19) = rs
                            tr(16, 19) = rs : tr(16, 25) = rs
                            tr(18, 7) = rs : tr(18, 25) = rs
                            tr(20, 1) = rs : tr(20, 7) = rs

                        Case 4
                            rs = 0.1596107
                            tr(2, 4) = rs : tr(2, 22) = rs : tr(2, 8) = rs : tr(2, 26) = rs
                            tr(4, 2) = rs : tr(4, 8) = rs : tr(4, 10) = rs : tr(4, 16) = rs
                            tr(6, 2) = rs : tr(6, 20) = rs : tr(6, 4) = rs : tr(6, 22) = rs
                            tr(8, 10) = rs : tr(8, 16) = rs : tr(8, 20) = rs : tr(8, 26) = rs
                            tr(9, 16) = rs : tr(9, 18) = rs : tr(9, 22) = rs : tr(9, 24) = rs
                            tr(10, 4) = rs : tr(10, 6) = rs : tr(10, 16) = rs : tr(10, 18) = rs
                            tr(11, 4) = rs : tr(11, 6) = rs : tr(11, 10) = rs : tr(11, 12) = rs
                            tr(12, 10) = rs : tr(12, 12) = rs : tr(12, 22) = rs : tr(12, 24) = rs
                            tr(14, 6) = rs : tr(14, 24) = rs : tr(14, 8) = rs : tr(14, 26) = rs
                            tr(16, 2) = rs : tr(16, 8) = rs : tr(16, 12) = rs : tr(16, 18) = rs
                            tr(18, 2) = rs : tr(18, 20) = rs : tr(18, 6) = rs : tr(18, 24) = rs
                            tr(20, 12) = rs : tr(20, 18) = rs : tr(20, 20) = rs : tr(20, 26) = rs
                        Case 5
                            rs = -0.2222226
                            tr(2, 5) = rs : tr(2, 23) = rs
                            tr(4, 11) = rs : tr(4, 17) = rs
                            tr(6, 5) = rs : tr(6, 23) = rs
                            tr(8, 11) = rs : tr(8, 17) = rs
                            tr(9, 13) = rs : tr(9, 15) = rs
                            tr(10, 13) = rs : tr(10, 15) = rs
                            tr(11, 13) = rs : tr(11, 15) = rs
                            tr(12, 13) = rs : tr(12, 15) = rs
                            tr(14, 5) = rs : tr(14, 23) = rs
                            tr(16, 11) = rs : tr(16, 17) = rs
                            tr(18, 5) = rs : tr(18, 23) = rs
                            tr(20, 11) = rs : tr(20, 17) = rs

                        Case 7
                            rs = -0.1040551
                            tr(2, 7) = rs : tr(2, 25) = rs
                            tr(4, 1) = rs : tr(4, 7) = rs
                            tr(6, 1) = rs : tr(6, 19) = rs
                            tr(8, 19) = rs : tr(8, 25) = rs
                            tr(9, 25) = rs : tr(9, 27) = rs
                            tr(10, 7) = rs : tr(10, 9) = rs
                            tr(11, 1) = rs : tr(11, 3) = rs
                            tr(12, 19) = rs : tr(12, 21) = rs
                            tr(14, 9) = rs : tr(14, 27) = rs
                            tr(16, 3) = rs : tr(16, 9) = rs
                            tr(18, 3) = rs : tr(18, 21) = rs
                            tr(20, 21) = rs : tr(20, 27) = rs
                        Case 10
                            rs = -0.194445
                            tr(2, 10) = rs : tr(2, 18) = rs
                            tr(4, 6) = rs : tr(4, 22) = rs
                            tr(6, 12) = rs : tr(6, 16) = rs
                            tr(8, 4) = rs : tr(8, 24) = rs
                            tr(9, 8) = rs : tr(9, 20) = rs
                            tr(10, 2) = rs : tr(10, 26) = rs
                            tr(11, 8) = rs : tr(11, 20) = rs
                            tr(12, 2) = rs : tr(12, 26) = rs
                            tr(14, 12) = rs : tr(14, 16) = rs
                            tr(16, 4) = rs : tr(16, 24) = rs
                            tr(18, 10) = rs : tr(18, 18) = rs
                            tr(20, 6) = rs : tr(20, 22) = rs
                        Case 11
                            rs = 0.05555563
                            tr(2, 11) = rs : tr(2, 15) = rs
                            tr(4, 15) = rs : tr(4, 23) = rs
                            tr(6, 15) = rs : tr(6, 17) = rs
                            tr(8, 5) = rs : tr(8, 15) = rs
                            tr(9, 5) = rs : tr(9, 11) = rs
                            tr(10, 11) = rs : tr(10, 23) = rs
                            tr(11, 17) = rs : tr(11, 23) = rs
                            tr(12, 5) = rs : tr(12, 17) = rs
                            tr(14, 11) = rs : tr(14, 13) = rs
                            tr(16, 13) = rs : tr(16, 23) = rs
                            tr(18, 13) = rs : tr(18, 17) = rs
                            tr(20, 5) = rs : tr(20, 13) = rs
                        Case 12
                            rs = 1.284386
                            tr(2, 12) = rs
                            tr(4, 24) = rs
                            tr(6, 18) = rs
                            tr(8, 6) = rs
                            tr(9, 2) = rs
                            tr(10, 20) = rs
                            tr(11, 26) = rs
                            tr(12, 8) = rs
                            tr(14, 10) = rs
                            tr(16, 22) = rs
                            tr(18, 16) = rs
                            tr(20, 4) = rs
                        Case 13
                            rs = 0.05555541
                            tr(2, 13) = rs : tr(2, 17) = rs
                            tr(4, 5) = rs : tr(4, 13) = rs
                            tr(6, 11) = rs : tr(6, 13) = rs
                            tr(8, 13) = rs : tr(8, 23) = rs
                            tr(9, 17) = rs : tr(9, 23) = rs
                            tr(10, 5) = rs : tr(10, 17) = rs
                            tr(11, 5) = rs : tr(11, 11) = rs
                            tr(12, 11) = rs : tr(12, 23) = rs
                            tr(14, 15) = rs : tr(14, 17) = rs
                            tr(16, 5) = rs : tr(16, 15) = rs
                            tr(18, 11) = rs : tr(18, 15) = rs
                            tr(20, 15) = rs : tr(20, 23) = rs
                        Case 14
                            rs = -0.111111
                            tr(2, 14) = rs : tr(4, 14) = rs : tr(6, 14) = rs : tr(8, 14) = rs
                            tr(9, 14) = rs : tr(10, 14) = rs : tr(11, 14) = rs : tr(12, 14) = rs
                            tr(14, 14) = rs : tr(16, 14) = rs : tr(18, 14) = rs : tr(20, 14) = rs
                        Case 16
                            rs = -0.006608076
                            tr(2, 16) = rs
                            tr(4, 4) = rs
                            tr(6, 10) = rs
                            tr(8, 22) = rs
                            tr(9, 26) = rs
                            tr(10, 8) = rs
                            tr(11, 2) = rs
                            tr(12, 20) = rs
                            tr(14, 18) = rs
                            tr(16, 6) = rs
                            tr(18, 12) = rs
                            tr(20, 24) = rs
                    End Select
                End If

            Next
        Next

    End Sub
    '
    ' *****  使用ファイルA名の読込み
    '
    Public Sub UFileAddA()

        Dim i, j, k As Integer

        ' Moves the name in UFileA(0) to the front of the recent list UFileA(1..6). If it already
        ' sits at 1..6, the entries above it shift down one and cover the old copy; otherwise all
        ' shift and entry 6 drops off. Example: [A, B, C] with B added gives [B, A, C].
        j = 0

        For i = 1 To 6
            If UFileA(i) = UFileA(0) Then
                For k = i - 1 To 0 Step -1
                    UFileA(k + 1) = UFileA(k)
                Next
                j = 1
                Exit For
            End If
        Next

        If j = 0 Then
            For k = 5 To 0 Step -1
                UFileA(k + 1) = UFileA(k)
            Next

        End If

        ' Saves the reordered list right away.
        Call UseFileAOut()

    End Sub
    Public Sub UseFileAIn()

        ' Fills UFileA from index 1 with one name per line until the file ends. A missing file
        ' leaves the list unchanged.
        Dim j As Integer
        Dim msg As String

        msg = DirOpen & "\ElMa3DUFileA.tmp"

        Try
            Dim outbase As System.IO.StreamReader

            outbase = New System.IO.StreamReader(msg)
            j = 0
            Do While outbase.Peek <> -1
                j += 1
                UFileA(j) = outbase.ReadLine
            Loop
            outbase.Close()

        Catch ex As Exception

        End Try

    End Sub
    Public Sub UseFileAOut()

        ' Writes names 1 to 6 and stops at the first empty entry, so a gap ends the saved list.
        Dim i, j As Integer
        Dim msg As String

        msg = DirOpen & "\ElMa3DUFileA.tmp"

        Dim outbase As System.IO.StreamWriter

        outbase = New System.IO.StreamWriter(msg)

        For i = 1 To 6
            If UFileA(i) = "" Then Exit For
            outbase.WriteLine(UFileA(i))
        Next

        outbase.Close()

    End Sub

    '
    ' ***** 座標系の計算
    '
    Public Sub XYCalc(ByRef xb As Single, ByRef yb As Single)

        ' Converts drawing coordinates to pixels in place. x is measured from Xlower and y
        ' downwards from Yupper, and Cfix scales whichever axis DrawScale adjusted.
        Dim xbb, ybb As Single

        xbb = xb - XaxisMin : ybb = yb - YaxisMin

        ' Example: with Cfix = 1, XYscale = 80, XaxisMin = 0 and Xlower = 50, x = 1 maps to pixel
        ' 130, which MouseCalc maps back to 1.
        If Cfix < 1.0 Then
            xb = xbb * XYscale + Xlower
            yb = Yupper - ybb * XYscale * Cfix
        Else
            xb = xbb * XYscale / Cfix + Xlower
            yb = Yupper - ybb * XYscale
        End If

    End Sub


End Module
