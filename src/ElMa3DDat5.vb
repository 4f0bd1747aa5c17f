''' <summary>
''' Grows a 3D mesh of 20-node elements outward from the faces of its bounding box, adding Nsect
''' element layers per face so that the outer extent reaches RatioSim times the original size.
''' Button1_Click validates the inputs, then InitialSet labels each free element face with the box
''' side (1 to 6) it lies on and enlarges the material tables. For every side not excluded by
''' KsymSurf, the chain DataStore1, LeftPlaneSet, MeshPlaneCalc, ElemGene, ReNumPoint and Assemble
''' runs in that fixed order. Data passes between these steps through the class-level arrays: the
''' boundary face nodes become section 0 of Xdata2, MeshPlaneCalc appends alternating corner-only
''' and full sections, ElemGene joins those sections into elements with local node numbers, and
''' ReNumPoint and Assemble map the elements into the shared ElMa3DCom model. DataStore1 snapshots
''' the model before each side, so each side builds on the result of the sides processed before it.
''' </summary>
Public Class ElMa3DDat5
    'New3D  構造の3次元外郭拡大
    Dim Nelem1, Nelem2, Nelemb, NelemS, NmatL As Integer 'NmatL
    Dim Npoint1, Npoint2, Npointb, NpointS, Npv As Integer
    Dim NRb, Ns2 As Integer
    Dim Jpoint() As Integer
    Dim NNelem1(,) As Integer
    Dim NNelem2(,) As Integer
    Dim NumPoint2() As Integer
    ''' <summary>
    ''' Indexed by axis 1 to 3. A value of 0 extends both sides of the axis; a negative value skips
    ''' the minimum side and a positive value skips the maximum side, and the sign also selects the
    ''' scaling origin in AxisValue.
    ''' </summary>
    Dim KsymSurf(3) As Integer
    Dim NLadd(,) As Integer
    Dim NLelem(,) As Integer
    Dim NRelem(,) As Integer
    Dim NumNodeV() As Integer
    Dim NumMat1() As Integer

    ''' <summary>
    ''' Centre of the bounding box on each axis, set in InitialSet; used as the scaling origin when
    ''' KsymSurf is 0.
    ''' </summary>
    Dim AxC(3) As Single
    Dim Xdata1() As Single
    Dim Ydata1() As Single
    Dim Zdata1() As Single
    Dim Xdata2() As Single
    Dim Ydata2() As Single
    Dim Zdata2() As Single

    Dim XL(), YL() As Single
    Dim XLdat(), YLdat(), ZLdat() As Single
    Dim XM(), YM() As Single
    Dim XR(), YR() As Single
    Dim XRdat(), YRdat(), ZRdat() As Single

    Private Sub Assemble()
        'データの重ね合わせとデータへの追加
        ElMa3DCom.Nelem = Nelem1 + Nelem2
        ReDim ElMa3DCom.NNelem(ElMa3DCom.Nelem, 20) '要素節点
        ReDim ElMa3DCom.NumMat(ElMa3DCom.Nelem) '要素の材料番号
        Dim i, j As Integer
        'データのコピー(1)
        For i = 1 To Nelem1
            ElMa3DCom.NumMat(i) = NumMat1(i)
            For j = 1 To 20
                ElMa3DCom.NNelem(i, j) = NNelem1(i, j)
            Next j
        Next i
        ElMa3DCom.Nelem = Nelem1
        'データコピー(2)
        For i = 1 To Nelem2
            ElMa3DCom.Nelem = ElMa3DCom.Nelem + 1
            ElMa3DCom.NumMat(ElMa3DCom.Nelem) = NmatL
            For j = 1 To 20
                ' Local node numbers from ElemGene are converted to model node numbers through
                ' NumPoint2, so nodes that ReNumPoint merged are shared with the existing mesh.
                ElMa3DCom.NNelem(ElMa3DCom.Nelem, j) = NumPoint2(NNelem2(i, j))
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Maps a coordinate vbase on axis kb to vnew = A1 + B1*(vbase - A1), scaling it away from an
    ''' origin A1. With KsymSurf 0 the origin is the box centre and the factor is rb. Otherwise the
    ''' origin is the box minimum (negative) or maximum (positive) and the factor is (rb+1)/2.
    ''' Example: with min 0, max 10 and rb 3, a negative KsymSurf maps 10 to 0 + 2*10 = 20, and
    ''' KsymSurf 0 maps 10 to 5 + 3*5 = 20 as well.
    ''' </summary>
    Private Sub AxisValue(ByVal kb As Integer, ByVal rb As Single, ByVal vbase As Single, ByRef vnew As Single)
        'K軸についての同じ数への変換
        Dim A1, B1 As Single
        Select Case KsymSurf(kb)
            Case 0 '反転しない場合
                A1 = AxC(kb)
                B1 = rb
            Case Is < 0 '外向きのK軸座標最小複写対象
                A1 = ElMa3DCom.AxisMin(kb)
                B1 = 0.5 * rb + 0.5
            Case Is > 0 '外向きのK軸座標最大複写対象
                A1 = ElMa3DCom.AxisMax(kb)
                B1 = 0.5 * rb + 0.5
        End Select
        vnew = A1 + B1 * (vbase - A1)
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the current model. Assemble and ReNumPoint then rebuild the model from
    ''' this copy plus the new data, because ReDim without Preserve clears the ElMa3DCom arrays.
    ''' </summary>
    Private Sub DataStore1()
        '元データを記憶
        ReDim NNelem1(ElMa3DCom.Nelem, 20) '
        ReDim NumMat1(ElMa3DCom.Nelem) '
        ReDim Xdata1(ElMa3DCom.Npoint)
        ReDim Ydata1(ElMa3DCom.Npoint)
        ReDim Zdata1(ElMa3DCom.Npoint)
        Dim i, j As Integer
        For i = 1 To ElMa3DCom.Nelem
            NumMat1(i) = ElMa3DCom.NumMat(i)
            For j = 1 To 20
                NNelem1(i, j) = ElMa3DCom.NNelem(i, j)
            Next j
        Next i
        For i = 1 To ElMa3DCom.Npoint
            Xdata1(i) = ElMa3DCom.Xdata(i)
            Ydata1(i) = ElMa3DCom.Ydata(i)
            Zdata1(i) = ElMa3DCom.Zdata(i)
        Next i
        Nelem1 = ElMa3DCom.Nelem
        Npoint1 = ElMa3DCom.Npoint
    End Sub

    ''' <summary>
    ''' Builds Nelemb elements per layer. Section offsets advance by Npointb + Npv for each layer.
    ''' Example: with Npointb 10 and Npv 4, layer 2 uses i1 = 14 for the previous full section, i2 =
    ''' 24 for the mid section and i4 = 28 for the next full section.
    ''' </summary>
    Private Sub ElemGene()
        '合成要素の生成
        Dim i, j, k, n, i1, i2, i3, i4, i5 As Integer
        Dim Jv(8), Nadd(8) As Integer
        k = 0
        i3 = Npointb + Npv
        For i = 1 To ElMa3DCom.Nsect
            i1 = i3 * (i - 1) '前断面の番号減分
            i2 = i1 + Npointb '中間断面の番号増分
            i4 = i2 + Npv '次断面の番号増分
            For n = 1 To Nelemb
                For j = 1 To 8
                    Jv(j) = NLelem(n, j) '節点番号(0 ＜ NJV <= 8)
                    Nadd(j) = NumNodeV(Jv(j)) '変位要素としての節点番号（０を含む)
                Next j
                k = k + 1
                For j = 1 To 8
                    ' Element slots 1 to 8 take the face on the earlier full section and slots 13
                    ' to 20 the same face on the later one. Slots 9 to 12 take the mid-section
                    ' nodes under the four corners, which are at odd positions 1, 3, 5 and 7.
                    NNelem2(k, j) = Jv(j) + i1 '最初の断面の節点番号
                    NNelem2(k, j + 12) = Jv(j) + i4 '２番目の断面の節点番号
                Next j
                For j = 1 To 4
                    i5 = 2 * j - 1
                    ' NumNodeV gives the compact corner index used in the corner-only mid
                    ' sections. It is valid only for corner nodes, which is why only odd face
                    ' positions are read here.
                    NNelem2(k, j + 8) = Nadd(i5) + i2 '中間断面の節点番号
                Next j
            Next n
        Next i
    End Sub

    ''' <summary>
    ''' deps is the distance from a box plane within which a face centroid still counts as lying on
    ''' that plane.
    ''' </summary>
    Private Sub InitialSet(ByVal deps As Single)
        Dim j, k, i1 As Integer
        Dim ksrf, i5 As Integer
        Dim SS, XM, YM, ZM As Single
        ReDim ElMa3DCom.KdrawElem(ElMa3DCom.Nelem) '要素境界面使用状況
        ReDim ElMa3DCom.KSelem(ElMa3DCom.Nelem, 6) '要素中面節点存在
        For j = 1 To ElMa3DCom.Nelem
            ElMa3DCom.KdrawElem(j) = 1
        Next j
        ' KSelem is read after InnerCheck2 has filled it; a positive value at that point makes the
        ' face -1 below, so it is never chosen as a boundary face.
        ElMa3DCom.AxisCheck(1, ElMa3DCom.Nelem, ElMa3DCom.Rlenmax) '最大長さの計算
        ElMa3DCom.InnerCheck2(1, ElMa3DCom.Nelem) '要素面使用状況の計算
        For j = 1 To ElMa3DCom.Nelem
            For ksrf = 1 To 6
                If ElMa3DCom.KSelem(j, ksrf) > 0 Then
                    ElMa3DCom.KSelem(j, ksrf) = -1
                    Continue For
                End If
                ElMa3DCom.SurfaceSet(j, ksrf, ElMa3DCom.KsurfPoint) '中面の節点番号取得
                XM = 0 : YM = 0 : ZM = 0
                ' The centroid is averaged over the four face corners only, at positions 1, 3, 5
                ' and 7 from SurfaceSet.
                For i5 = 1 To 7 Step 2
                    XM = XM + ElMa3DCom.Xdata(ElMa3DCom.KsurfPoint(i5))
                    YM = YM + ElMa3DCom.Ydata(ElMa3DCom.KsurfPoint(i5))
                    ZM = ZM + ElMa3DCom.Zdata(ElMa3DCom.KsurfPoint(i5))
                Next i5
                XM = 0.25 * XM : YM = 0.25 * YM : ZM = 0.25 * ZM
                For i5 = 1 To 3
                    Select Case i5
                        Case 1
                            SS = XM
                        Case 2
                            SS = YM
                        Case 3
                            SS = ZM
                    End Select
                    ' Axes are tested in x, y, z order and the first match wins, so a face near
                    ' two box planes takes the lower axis. Codes are 2*axis-1 for the minimum side
                    ' and 2*axis for the maximum side; for example, a centroid near the maximum y
                    ' plane gets 4. These codes match the k values used by LeftPlaneSet and
                    ' MeshPlaneCalc.
                    If SS < ElMa3DCom.AxisMin(i5) + deps Then
                        ElMa3DCom.KSelem(j, ksrf) = 2 * i5 - 1
                        Exit For
                    End If
                    If SS > ElMa3DCom.AxisMax(i5) - deps Then
                        ElMa3DCom.KSelem(j, ksrf) = 2 * i5
                        Exit For
                    End If
                Next i5
            Next ksrf
        Next j
        For i1 = 1 To 3 '対称面の座標値記憶
            AxC(i1) = 0.5 * (ElMa3DCom.AxisMin(i1) + ElMa3DCom.AxisMax(i1))
        Next i1
        ' The material tables are only enlarged when NmatL is Nmat+1. Each table is copied aside
        ' first because ReDim without Preserve clears it, then the old rows are restored; the new
        ' row is left at its default zeros.
        If NmatL > ElMa3DCom.Nmat Then '拡大データの追加時
            If ElMa3DCom.KindField = 1 Or ElMa3DCom.KindField = 2 Then
                Dim NM1() As Integer
                ReDim NM1(ElMa3DCom.Nmat)
                For k = 1 To ElMa3DCom.Nmat
                    NM1(k) = ElMa3DCom.NMdiv(k) '現在の分割数
                Next k
                ReDim ElMa3DCom.NMdiv(NmatL) '再設定分割数
                For k = 1 To ElMa3DCom.Nmat
                    ElMa3DCom.NMdiv(k) = NM1(k) '分割数を元に戻す
                Next k
                Dim BMat1(,), Rmyu1(,) As Single '初期値
                ReDim BMat1(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax)
                ReDim Rmyu1(ElMa3DCom.Nmat, ElMa3DCom.NMdivMax)
                For k = 1 To ElMa3DCom.Nmat
                    Dim Nm0 As Integer = ElMa3DCom.NMdiv(k)
                    ' Only divisions 0 to NMdiv(k) are copied for each material; entries beyond
                    ' that stay at zero.
                    For j = 0 To Nm0
                        BMat1(k, j) = ElMa3DCom.BMat(k, j)
                        Rmyu1(k, j) = ElMa3DCom.Rmyu(k, j)
                    Next j
                Next k
                ReDim ElMa3DCom.BMat(NmatL, ElMa3DCom.NMdivMax)
                ReDim ElMa3DCom.Rmyu(NmatL, ElMa3DCom.NMdivMax)
                For k = 1 To ElMa3DCom.Nmat
                    Dim Nm0 As Integer = ElMa3DCom.NMdiv(k)
                    For j = 0 To Nm0
                        ElMa3DCom.BMat(k, j) = BMat1(k, j)
                        ElMa3DCom.Rmyu(k, j) = Rmyu1(k, j)
                    Next j
                Next k
            End If
            Dim DataMat2(,) As Single '材料データの上書き
            ReDim DataMat2(ElMa3DCom.Nmat, ElMa3DCom.Mprop)
            For k = 1 To ElMa3DCom.Nmat
                For j = 1 To ElMa3DCom.Mprop
                    DataMat2(k, j) = ElMa3DCom.DataMat(k, j)
                Next j
            Next k
            ReDim ElMa3DCom.DataMat(NmatL, ElMa3DCom.Mprop)
            For k = 1 To ElMa3DCom.Nmat
                For j = 1 To ElMa3DCom.Mprop
                    ElMa3DCom.DataMat(k, j) = DataMat2(k, j)
                Next j
            Next k
            If ElMa3DCom.KindField > 1 Then
                Dim KindJdef2() As Integer
                ReDim KindJdef2(ElMa3DCom.Nmat)
                For k = 1 To ElMa3DCom.Nmat
                    KindJdef2(k) = ElMa3DCom.KindJdef(k)
                Next k
                ReDim ElMa3DCom.KindJdef(NmatL)
                For k = 1 To ElMa3DCom.Nmat
                    ElMa3DCom.KindJdef(k) = KindJdef2(k)
                Next k
            End If
            ' Nmat is raised only after every table has been resized, because the copy loops above
            ' rely on the old count.
            ElMa3DCom.Nmat = NmatL
        End If '材料数NmatLの調整
    End Sub

    ''' <summary>
    ''' Collects the faces labelled k on the elements that existed when the button was pressed.
    ''' Their distinct nodes get local numbers 1 to Npointb: Mpoint maps model to local numbers and
    ''' NPR maps local to model numbers. The scan is done twice, once to count so the arrays can be
    ''' sized and once to fill NLelem.
    ''' </summary>
    Private Sub LeftPlaneSet(ByVal k As Integer)
        '境界面に節点を有する要素の節点データ設定
        Dim i1, j, j2, nodp As Integer
        ' Mpoint is sized by the node count at the start, which covers every node of the scanned
        ' elements because elements added by earlier sides are not scanned.
        Dim Mpoint(NpointS) As Integer
        Dim NPR(NpointS) As Integer
        Nelemb = 0 '境界面全体に属する要素数
        Npointb = 0 '境界面全体の節点数

        For i1 = 1 To NelemS
            For j = 1 To 6
                If ElMa3DCom.KSelem(i1, j) = k Then
                    Nelemb = Nelemb + 1
                    ElMa3DCom.SurfaceSet(i1, j, ElMa3DCom.KsurfPoint) '境界面の節点番号取得
                    For j2 = 1 To 8
                        If Mpoint(ElMa3DCom.KsurfPoint(j2)) = 0 Then
                            Npointb = Npointb + 1
                            Mpoint(ElMa3DCom.KsurfPoint(j2)) = Npointb
                            NPR(Npointb) = ElMa3DCom.KsurfPoint(j2)
                        End If
                    Next j2
                    Continue For
                End If
            Next j
        Next i1

        ReDim NLelem(Nelemb, 8) '左の要素に於ける境界面節点番号
        ReDim Jpoint(Npointb) ' 中間断面上の節点指定　0 ； しない 1：する
        ReDim NumNodeV(Npointb) '　各中間断面の節点の番号
        ReDim ElMa3DCom.Xmodel(Npointb) '境界面上の節点の座標の配列
        ReDim ElMa3DCom.Ymodel(Npointb)
        ReDim ElMa3DCom.Zmodel(Npointb)

        Dim j1 As Integer
        Nelemb = 0
        For i1 = 1 To NelemS
            For j = 1 To 6
                If ElMa3DCom.KSelem(i1, j) = k Then
                    Nelemb = Nelemb + 1
                    ElMa3DCom.SurfaceSet(i1, j, ElMa3DCom.KsurfPoint) '境界面の節点番号取得
                    ' The face nodes are stored in the order 1, 8, 7, 6, 5, 4, 3, 2. This reverses
                    ' the direction around the face while keeping node 1 first and the corners at
                    ' odd positions, which NodeCount and ElemGene rely on.
                    For j2 = 1 To 8
                        If j2 = 1 Then
                            j1 = 1
                        Else
                            j1 = 10 - j2
                        End If
                        NLelem(Nelemb, j2) = Mpoint(ElMa3DCom.KsurfPoint(j1))
                    Next j2
                    Continue For
                End If
            Next j
        Next i1
        For nodp = 1 To Npointb
            ElMa3DCom.Xmodel(nodp) = ElMa3DCom.Xdata(NPR(nodp))
            ElMa3DCom.Ymodel(nodp) = ElMa3DCom.Ydata(NPR(nodp))
            ElMa3DCom.Zmodel(nodp) = ElMa3DCom.Zdata(NPR(nodp))
        Next nodp

        ' NodeCount must run after NLelem is filled and Jpoint and NumNodeV are sized, because Npv
        ' from it is needed for Npoint2.
        Nelem2 = Nelemb * ElMa3DCom.Nsect
        NodeCount() '節点数の計算

        ' Layout of Xdata2: Nsect+1 full sections of Npointb nodes, with a corner-only section of
        ' Npv nodes between each pair. Example: Npointb 10, Npv 4 and Nsect 2 give 30 + 8 = 38
        ' nodes.
        Npoint2 = Npointb * (ElMa3DCom.Nsect + 1) + Npv * ElMa3DCom.Nsect '合成される節点数
        ReDim NNelem2(Nelem2, 20)  '合成後の要素配列
        ReDim NumPoint2(Npoint2) '合成前後の節点番号
        ReDim Xdata2(Npoint2) 'データ追加以降の座標値
        ReDim Ydata2(Npoint2)
        ReDim Zdata2(Npoint2)

        ' Section 0 is the original boundary face; MeshPlaneCalc reads its coordinates back from
        ' Xdata2(1 to Npointb).
        SectStore(0, Npointb) '境界面データの記憶

    End Sub

    ''' <summary>
    ''' Generates Ns2 = 2*Nsect sections beyond face k. The ratio rises linearly from 1 to RatioSim,
    ''' with the last step set exactly to RatioSim. Example: RatioSim 3 and Nsect 2 give ratios 1.5,
    ''' 2, 2.5 and 3.
    ''' </summary>
    Private Sub MeshPlaneCalc(ByVal k As Integer)
        '分割面の節点座標計算
        Dim nKT, iz, nzp, inzp As Integer
        Dim j, js, i1 As Integer
        Dim H1, h0, WR22 As Single
        Dim W1, W00 As Single
        nKT = 0
        Select Case k
            Case 1
                nKT = 1
                W1 = ElMa3DCom.AxisMin(1)
            Case 2
                nKT = 1
                W1 = ElMa3DCom.AxisMax(1)
            Case 3
                nKT = 2
                W1 = ElMa3DCom.AxisMin(2)
            Case 4
                nKT = 2
                W1 = ElMa3DCom.AxisMax(2)
            Case 5
                nKT = 3
                W1 = ElMa3DCom.AxisMin(3)
            Case 6
                nKT = 3
                W1 = ElMa3DCom.AxisMax(3)
        End Select
        ' iz starts at 1, so odd steps produce corner-only mid sections and even steps produce
        ' full sections; iz is flipped after each step.
        H1 = Ns2
        iz = 1
        inzp = Npointb
        For j = 1 To Ns2
            If j < Ns2 Then
                h0 = 1.0 + (ElMa3DCom.RatioSim - 1.0) * j / H1
            Else
                h0 = ElMa3DCom.RatioSim
            End If
            ' The face's own axis takes a single new plane coordinate, while the two other axes
            ' are scaled from the section 0 coordinates by the same ratio, so the section widens
            ' as it moves outward.
            AxisValue(nKT, h0, W1, W00)
            WR22 = W00
            If iz = 0 Then
                nzp = Npointb
                Select Case nKT
                    Case 1
                        For i1 = 1 To Npointb
                            ElMa3DCom.Xmodel(i1) = WR22
                            AxisValue(2, h0, Ydata2(i1), W00)
                            ElMa3DCom.Ymodel(i1) = W00
                            AxisValue(3, h0, Zdata2(i1), W00)
                            ElMa3DCom.Zmodel(i1) = W00
                        Next i1
                    Case 2
                        For i1 = 1 To Npointb
                            AxisValue(1, h0, Xdata2(i1), W00)
                            ElMa3DCom.Xmodel(i1) = W00
                            ElMa3DCom.Ymodel(i1) = WR22
                            AxisValue(3, h0, Zdata2(i1), W00)
                            ElMa3DCom.Zmodel(i1) = W00
                        Next i1
                    Case 3
                        For i1 = 1 To Npointb
                            AxisValue(1, h0, Xdata2(i1), W00)
                            ElMa3DCom.Xmodel(i1) = W00
                            AxisValue(2, h0, Ydata2(i1), W00)
                            ElMa3DCom.Ymodel(i1) = W00
                            ElMa3DCom.Zmodel(i1) = WR22
                        Next i1
                End Select
            Else
                nzp = Npv
                ' js counts corner nodes in increasing local order, the same order NumNodeV
                ' assigned, so ElemGene's mid-section offsets point to the right nodes.
                js = 0
                Select Case nKT
                    Case 1
                        For i1 = 1 To Npointb
                            If Jpoint(i1) = 0 Then
                                js = js + 1
                                ElMa3DCom.Xmodel(js) = WR22
                                AxisValue(2, h0, Ydata2(i1), W00)
                                ElMa3DCom.Ymodel(js) = W00
                                AxisValue(3, h0, Zdata2(i1), W00)
                                ElMa3DCom.Zmodel(js) = W00
                            End If
                        Next i1
                    Case 2
                        For i1 = 1 To Npointb
                            If Jpoint(i1) = 0 Then
                                js = js + 1
                                AxisValue(1, h0, Xdata2(i1), W00)
                                ElMa3DCom.Xmodel(js) = W00
                                ElMa3DCom.Ymodel(js) = WR22
                                AxisValue(3, h0, Zdata2(i1), W00)
                                ElMa3DCom.Zmodel(js) = W00
                            End If
                        Next i1
                    Case 3
                        For i1 = 1 To Npointb
                            If Jpoint(i1) = 0 Then
                                js = js + 1
                                AxisValue(1, h0, Xdata2(i1), W00)
                                ElMa3DCom.Xmodel(js) = W00
                                AxisValue(2, h0, Ydata2(i1), W00)
                                ElMa3DCom.Ymodel(js) = W00
                                ElMa3DCom.Zmodel(js) = WR22
                            End If
                        Next i1
                End Select
            End If
            ' Each section is written right after the previous one, and inzp advances by its size.
            SectStore(inzp, nzp) '境界面の節点データ記憶
            If iz = 0 Then
                iz = 1
            Else
                iz = 0
            End If
            inzp = inzp + nzp
        Next j
    End Sub

    ''' <summary>
    ''' Marks the nodes at odd positions of the boundary faces as corners (Jpoint 0) and counts them
    ''' in Npv. Nodes at even positions are marked as mid-edge nodes (Jpoint 1). The corners are
    ''' then numbered 1 to Npv in local order.
    ''' </summary>
    Private Sub NodeCount()
        '節点番号の設定
        Dim i, j, k As Integer
        Dim nodeC(Npointb) As Integer
        Npv = 0 '挿入節点数ゼロリセット
        For i = 1 To Nelemb
            For j = 1 To 7 Step 2 '隅点
                k = NLelem(i, j)
                If nodeC(k) = 0 Then
                    Npv = Npv + 1
                    nodeC(k) = 1
                    Jpoint(k) = 0
                End If
            Next j
            For j = 2 To 8 Step 2 '辺中点
                k = NLelem(i, j)
                If nodeC(k) = 0 Then
                    nodeC(k) = 1
                    Jpoint(k) = 1
                End If
            Next j
        Next i
        '   変位要素用の節点番号
        k = 0
        For i = 1 To Npointb
            If Jpoint(i) = 0 Then
                k = k + 1
                NumNodeV(i) = k
            End If
        Next i
    End Sub

    ''' <summary>
    ''' New nodes are compared only with the Npoint1 nodes already in the model. Section 0 and any
    ''' node coinciding with the existing mesh therefore reuse the existing numbers, and all other
    ''' nodes are appended. Each NumPoint2 entry receives the resulting model number.
    ''' </summary>
    Private Sub ReNumPoint(ByVal rlenb As Single)
        '複写して移動する要素の節点番号の変換
        Dim i, j, k As Integer
        Dim Xp, Yp, Zp As Single
        Dim RDp, Rdx, rdz As Single
        Dim RDmin As Single
        ' The merge tolerance is a thousandth of the length passed in, applied per axis, as deps.
        RDmin = rlenb * 0.001
        ' The arrays are sized for the case where no node merges; Npoint then counts only the
        ' nodes actually stored, so the arrays may be longer than Npoint.
        ElMa3DCom.Npoint = Npoint1 + Npoint2
        ReDim ElMa3DCom.Xdata(ElMa3DCom.Npoint)
        ReDim ElMa3DCom.Ydata(ElMa3DCom.Npoint)
        ReDim ElMa3DCom.Zdata(ElMa3DCom.Npoint)
        For i = 1 To Npoint1 '元データの記憶
            ElMa3DCom.Xdata(i) = Xdata1(i)
            ElMa3DCom.Ydata(i) = Ydata1(i)
            ElMa3DCom.Zdata(i) = Zdata1(i)
        Next i
        ElMa3DCom.Npoint = Npoint1
        For i = 1 To Npoint2 '元データに同じ節点がすでに記録されているかのチェック

            Xp = Xdata2(i) : Yp = Ydata2(i) : Zp = Zdata2(i) '点iの座標
            j = 0
            For k = 1 To Npoint1
                Rdx = Math.Abs(Xp - ElMa3DCom.Xdata(k))
                RDp = Math.Abs(Yp - ElMa3DCom.Ydata(k))
                rdz = Math.Abs(Zp - ElMa3DCom.Zdata(k))
                ' The first existing node within the tolerance on all three axes is taken; if none
                ' is found, j stays 0.
                If Rdx < RDmin And RDp < RDmin And rdz < RDmin Then
                    j = k '同じ座標の節点データが存在
                    Exit For
                End If
            Next k
            If j = 0 Then '節点iが新たな節点のとき
                ElMa3DCom.Npoint = ElMa3DCom.Npoint + 1
                ElMa3DCom.Xdata(ElMa3DCom.Npoint) = Xp
                ElMa3DCom.Ydata(ElMa3DCom.Npoint) = Yp
                ElMa3DCom.Zdata(ElMa3DCom.Npoint) = Zp
                j = ElMa3DCom.Npoint '新番号
            End If
            NumPoint2(i) = j
        Next i

    End Sub

    ''' <summary>
    ''' Copies model slots 1 to nb into Xdata2 starting after position ib.
    ''' </summary>
    Private Sub SectStore(ByVal ib As Integer, ByVal nb As Integer)

        For i As Integer = 1 To nb
            Dim i1 As Integer = ib + i
            Xdata2(i1) = ElMa3DCom.Xmodel(i)
            Ydata2(i1) = ElMa3DCom.Ymodel(i)
            Zdata2(i1) = ElMa3DCom.Zmodel(i)
        Next i
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '入力仕様の設定
        ElMa3DCom.RatioSim = Val(TextBox1.Text)
        ElMa3DCom.Nsect = CInt(Val(TextBox2.Text))
        KsymSurf(1) = CInt(Val(TextBox3.Text))
        KsymSurf(2) = CInt(Val(TextBox4.Text))
        KsymSurf(3) = CInt(Val(TextBox5.Text))
        NmatL = CInt(Val(TextBox6.Text))

        Dim Jout As Integer
        ' Inputs are rejected when RatioSim is below 1.1, Nsect is below 1, or NmatL is neither an
        ' existing material nor exactly Nmat+1.
        If ElMa3DCom.RatioSim < 1.1 Then
            Jout = -1
        ElseIf ElMa3DCom.Nsect < 1 Then
            Jout = -1
        ElseIf NmatL < 1 Or NmatL > ElMa3DCom.Nmat + 1 Then
            Jout = -1
        Else
            Jout = 0
        End If
        If Jout < 0 Then
            Dim msgs As String
            msgs = "仕様データの入力が不適です！"
            MsgBox(msgs, MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        ' These counts are fixed before any side is processed, so LeftPlaneSet scans only the
        ' original elements even after earlier sides have added elements.
        NelemS = ElMa3DCom.Nelem
        NpointS = ElMa3DCom.Npoint
        Dim Jset As Integer = 0
        Dim Rlen1 As Single
        ElMa3DCom.SLengthCalc(Jset, Rlen1) '最大長さ軸方向長さの計算
        ' The length from SLengthCalc is squared, so its root is taken here; the same length sets
        ' deps and the merge tolerance in ReNumPoint.
        Rlen1 = Math.Sqrt(Rlen1)
        Dim deps As Single = Rlen1 * 0.001
        Ns2 = 2 * ElMa3DCom.Nsect
        InitialSet(deps)
        '１対の対象面ごとの演算
        Dim ksurf, kb As Integer
        For k As Integer = 1 To 3
            For ksurf = 1 To 2
                Jout = 0
                ' Sides are handled in the order x minimum, x maximum, y minimum, y maximum, z
                ' minimum, z maximum; kb gives the face code from InitialSet.
                If ksurf = 1 And KsymSurf(k) < 0 Then Jout = 1 '元形状の対称面：（－）方向はScan対象なし
                If ksurf = 2 And KsymSurf(k) > 0 Then Jout = 1 '　　　　　　　：（＋）方向はScan対象なし

                If Jout = 0 Then
                    DataStore1() '元データの記憶
                    kb = 2 * (k - 1) + ksurf '境界面番号
                    LeftPlaneSet(kb) '境界面に節点を有する要素の節点データ設定
                    MeshPlaneCalc(kb)  '分割面の節点座標計算
                    ElemGene() '合成要素の生成
                    ReNumPoint(Rlen1) '複写する節点番号の変換
                    Assemble() 'データの重ね合わせとデータへの追加
                End If
            Next ksurf
        Next k

        ' KdataChange marks the model as modified; InOut is set to 1 before AnalDat6 is opened for
        ' writing the output file.
        ElMa3DCom.KdataChange = 1 'データ変更を登録
        Dim resp As Integer
        resp = MsgBox("拡大構造を解析用データファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認")

        If resp = MsgBoxResult.Yes Then
            ElMa3DCom.InOut = 1
            Dim newForm = New AnalDat6
            newForm.Show()
        End If
        Me.Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '設定の中止
        Me.Close()

    End Sub

    Private Sub ElMa3DDat5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim msgs As String
        If ElMa3DCom.Nmat = 0 Then
            msgs = "構造のデータファイルが読み込まれていません！"
            MsgBox(msgs, MsgBoxStyle.OkOnly, "入力エラー")
            Me.Close()
        End If
        ' The fields show the current shared values, or the last values entered on this form, as
        ' defaults; the label lists the allowed material numbers, 1 to Nmat or Nmat+1.
        TextBox1.Text = LTrim(Str(ElMa3DCom.RatioSim))
        TextBox2.Text = LTrim(Str(ElMa3DCom.Nsect))
        TextBox3.Text = LTrim(Str(KsymSurf(1)))
        TextBox4.Text = LTrim(Str(KsymSurf(2)))
        TextBox5.Text = LTrim(Str(KsymSurf(3)))
        TextBox6.Text = LTrim(Str(NmatL))
        msgs = "既存の材料番号（" & Str(ElMa3DCom.Nmat) & "個） または追加の材料番号（"
        Label7.Text = msgs & Str(ElMa3DCom.Nmat + 1) & "）"

    End Sub

End Class
