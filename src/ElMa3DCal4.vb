''' <summary>
''' Runs the whole analysis from the Shown event on the UI thread, pumping messages with
''' Application.DoEvents every 100 elements or 1000 solver rows. Only KindElem 0, 20-node hexahedra,
''' is handled; for other kinds the node counts stay 0. The 27-entry tables used with Tr assume
''' Ngaus is 3.
''' </summary>
Public Class ElMa3DCal4

    ''' <summary>
    ''' InitializeComponent creates the labels, progress bar and picture boxes that the status and
    ''' progress code draws into, so it has to run before the Shown event fires.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Result file writer, opened by ResFile1U and closed at the end of the Shown handler. Every
    ''' ResFile and force routine must run between the two.
    ''' </summary>
    Dim SwK As IO.StreamWriter
    ''' <summary>
    ''' Count of reduced variables held at a nonzero fixed value, set by InitialSet1; it is the
    ''' length of KBfix and VBfix. Variables fixed at zero are not counted because Lcomp removes
    ''' them from the system altogether.
    ''' </summary>
    Dim NBvar As Integer
    ''' <summary>
    ''' Number of unknowns left after the variables fixed at zero are removed. Reduced numbers run
    ''' from 1 to Neff, and they size Tf, the rows of Tk and every solver loop.
    ''' </summary>
    Dim Neff As Integer
    ''' <summary>
    ''' Rows per block when the eddy-current matrix is split (NDmatrix &gt; 1): Neff / NDmatrix
    ''' rounded up, set by MemorySet. Block nq covers reduced rows NxF*(nq-1)+1 to NxF*nq.
    ''' </summary>
    Dim NxF As Integer
    ''' <summary>
    ''' Lower and upper ends of the progress scale. Solver1 and Solver1A blend them as st1*Fw1 +
    ''' (1-st1)*Fw2, and the Shown handler sets them to 0 and 100.
    ''' </summary>
    Dim Fw1 As Single
    Dim Fw2 As Single

    ''' <summary>
    ''' Reduced variable numbers of the nonzero fixed values, sorted ascending by BoundSort; VBfix
    ''' holds the matching value at the same index.
    ''' </summary>
    Dim KBfix() As Integer
    ''' <summary>
    ''' Per material, 1 when the material is treated as magnetized in the current-carrying static
    ''' case (KindField 2). Such materials get a magnetization load in QintSet, and in ElemMatrix
    ''' the value 1/Rmyu(KMenv, 0) instead of a StateCalc result.
    ''' </summary>
    Dim Kmag() As Integer
    ''' <summary>
    ''' Node numbers and values of the column maxima that ResFile6 writes. Slots 1 to 13 follow the
    ''' column order of ResFile3 and ResFile4 for the current KindField. Both arrays start at zero
    ''' and the comparisons are strict, so a column whose values are all zero keeps node 0.
    ''' </summary>
    Dim KVarMax(13) As Integer
    ''' <summary>
    ''' Maps a full variable index Ndim*(Kcomp(node)-1)+component to its reduced number, or to 0
    ''' when the variable is fixed at zero. Reads through a 0 land on Tf(0), which VectorCalc
    ''' clears, so fixed-zero variables read as zero.
    ''' </summary>
    Dim Lcomp() As Integer
    Dim Nrest() As Integer
    ''' <summary>
    ''' Per renumbered node (index Kcomp(node)), the number of elements that contain it. VectorCalc
    ''' divides the summed element contributions by this count to get the nodal average.
    ''' </summary>
    Dim Nw() As Integer
    ''' <summary>
    ''' The same count restricted to elements whose material has DataMat(,2) &gt; 0. It is built
    ''' only for KindField 3 and averages the current density in TUvec2, so a node that touches no
    ''' such element has 0.
    ''' </summary>
    Dim Nw2() As Integer
    ''' <summary>
    ''' Per-material results of Impedance. Area is the summed mean cross-section of the element
    ''' chains, RIe is the load current DataMat(,4)*Area, and RImp and RImpb are the two accumulated
    ''' parts, finally divided by Area.
    ''' </summary>
    Dim Area() As Double
    ''' <summary>
    ''' Element matrix of one element, Nvar by Nvar. Local variables are ordered node by node, with
    ''' the components inside each node; NPrefer holds the matching reduced numbers.
    ''' </summary>
    Dim Ek(,) As Double
    ''' <summary>
    ''' Load on each local node of one element: the Gauss-integrated source times that node's shape
    ''' function. QintSet adds it into Tf.
    ''' </summary>
    Dim Qq(20) As Double
    Dim RIe() As Double
    Dim RIeb() As Double
    Dim RImp() As Double
    Dim RImpb() As Double
    Dim RImpP() As Double
    Dim RImpPb() As Double
    ''' <summary>
    ''' Right-hand side before solving and solution after, indexed by reduced number. Index 0 is a
    ''' sink for fixed-zero variables: loads added through Lcomp = 0 go there, and VectorCalc resets
    ''' it to 0 before any read.
    ''' </summary>
    Dim Tf() As Double
    ''' <summary>
    ''' Copy of the assembled right-hand side for the split eddy-current solve. MatrixCalcD reloads
    ''' Tf from it at the start of each pass, because forward elimination overwrites Tf.
    ''' </summary>
    Dim Tfbuf() As Double
    ''' <summary>
    ''' Solutions of the previous iteration and of the one before it, allocated only when NKmax &gt;
    ''' 1. FluctCheck compares against TfOld, and RelaxCalc uses both arrays.
    ''' </summary>
    Dim TfOld() As Double
    Dim TfOldx() As Double
    ''' <summary>
    ''' Band matrix storage. For KindField &lt; 3 only the upper band of the symmetric matrix is
    ''' kept: Tk(row, c) holds column row+c-1, so c = 1 is the diagonal. For KindField 3 the full
    ''' band is kept, with the diagonal at c = mb and column row+c-mb. In the split solve the rows
    ''' are local to the current block.
    ''' </summary>
    Dim Tk(,) As Double
    ''' <summary>
    ''' Magnitude of the three TUvec components at each renumbered node, for KindField &lt; 3.
    ''' ElemMatrix and ElemMatrixV copy it into TEA.
    ''' </summary>
    Dim TUA() As Double
    ''' <summary>
    ''' Nodal vector results per renumbered node. There are 3 values per node for KindField &lt; 3
    ''' and 6 for KindField 3 (x, y and z, each as a pair). ResFile4 later overwrites the first
    ''' Npoint slots with the current density modulus.
    ''' </summary>
    Dim TUvec() As Double
    ''' <summary>
    ''' Current density per renumbered node, in the same six-slot pair layout as TUvec; used only
    ''' for KindField 3.
    ''' </summary>
    Dim TUvec2() As Double
    ''' <summary>
    ''' Scratch row for Solver1: the current pivot row divided by its diagonal, mb entries long.
    ''' </summary>
    Dim Ua() As Double
    Dim VarMax(13) As Single
    Dim VBfix() As Double
    ''' <summary>
    ''' Eddy loss per material, filled by EddyPower and printed by ResFile5.
    ''' </summary>
    Dim WEddy() As Double

    ''' <summary>
    ''' Computes the half band width of the reduced system. For each element it takes the smallest
    ''' and largest reduced numbers among the element's unknowns and keeps the largest spread;
    ''' adding 1 counts the diagonal. Example: an element whose unknowns span reduced numbers 120 to
    ''' 185 has a spread of 65, so mb becomes at least 66. It reads Lcomp, so it must run after
    ''' InitialSet1.
    ''' </summary>
    Private Sub BandWidth(ByRef mb As Integer)
        Dim j, k, mi, i1, i2, kd, jtot, jx, j1 As Integer

        If KindElem = 0 Then '６面体要素の場合
            jtot = 20
        End If
        mb = 0

        For k = 1 To Nelem
            '要素のノードループ
            i1 = 0
            i2 = 0
            For j = 1 To jtot
                mi = NNelem(k, j) '節点番号
                kd = Ndim * (Kcomp(mi) - 1) '縮小マトリックスの変数番号の参照
                For jx = 1 To Ndim '各座標X,Y,Z変数
                    kd = kd + 1
                    j1 = Lcomp(kd) '縮小マトリックス用の変数番号
                    ' Zero marks a variable fixed at zero, which has no row in the reduced system.
                    If j1 > 0 Then
                        ' The first unknown found starts both the low mark and the high mark.
                        If i1 = 0 Then
                            i1 = j1
                            i2 = j1
                        Else
                            If j1 < i1 Then
                                i1 = j1
                            ElseIf j1 > i2 Then
                                i2 = j1
                            End If
                        End If
                    End If
                Next jx
            Next j
            ' An element whose unknowns are all fixed leaves i1 = i2 = 0 and adds no width.
            kd = i2 - i1
            If kd > mb Then mb = kd
        Next k

        '配列宣言におけるバンド幅
        mb = mb + 1
    End Sub

    ''' <summary>
    ''' Selection sort of KBfix into ascending order. Each VBfix entry moves with its variable
    ''' number, so the pairs stay matched.
    ''' </summary>
    Private Sub BoundSort()
        Dim ix, jx, kd, kb As Integer
        Dim vb As Single

        For ix = 1 To NBvar - 1
            kd = ix
            For jx = ix + 1 To NBvar
                ' kd tracks the position of the smallest variable number left in the unsorted
                ' part.
                If KBfix(jx) < KBfix(kd) Then kd = jx
            Next jx
            kb = KBfix(kd)
            vb = VBfix(kd)
            KBfix(kd) = KBfix(ix)
            VBfix(kd) = VBfix(ix)
            KBfix(ix) = kb
            VBfix(ix) = vb
        Next ix

    End Sub

    ''' <summary>
    ''' Diagnostic dump of Tf(1..nx) to ElMa3DCal4debug.dat in DirOpen, five values per line. It
    ''' ends with Stop, which suspends execution the way a breakpoint does.
    ''' </summary>
    Private Sub DebugTf(ByVal nx As Integer)
        Dim DirectoryName, FileName As String
        Dim i, kc, id As Integer

        id = FreeFile()
        DirectoryName = DirOpen
        FileName = DirectoryName + "\ElMa3DCal4debug.dat"
        FileOpen(id, FileName, OpenMode.Output)
        Dim straa As String = ""

        kc = 0
        For i = 1 To nx
            ' kc counts the values already on the current line; when it reaches 4, the fifth value
            ' has been added and the line is written.
            If kc = 0 Then
                straa = Str(Tf(i))
            Else
                straa += ",  " + Str(Tf(i))
            End If
            If kc = 4 Then
                PrintLine(id, straa)
                kc = 0
            Else
                kc = kc + 1
            End If
        Next i
        ' Writes the last partial line when nx is not a multiple of five.
        If kc > 0 Then PrintLine(id, straa)

        FileClose(id)
        Stop
    End Sub
    ''' <summary>
    ''' Diagnostic dump of the renumbering. For each original node it writes the node's Kcomp
    ''' position and the reduced number of each of its Ndim variables, where 0 means fixed at zero;
    ''' it ends with Stop.
    ''' </summary>
    Private Sub Debug1()
        Dim DirectoryName, FileName As String
        Dim j As Integer, k, jx, id As Integer
        id = FreeFile()
        DirectoryName = DirOpen
        FileName = DirectoryName + "\ElMa3DCal4debug1.dat"
        FileOpen(id, FileName, OpenMode.Output)
        Dim straa As String = "縮小マトリックス用変換配列データ"
        WriteLine(id, straa)
        WriteLine(id, "節点番号、節点順序、各次元の縮小ﾏﾄﾘｯｸｽ変数番号")

        For j = 1 To Npoint
            k = Kcomp(j)
            straa = Str(j) + ",  " + Str(k)
            For jx = 1 To Ndim
                straa += ",  " + Str(Lcomp(Ndim * (k - 1) + jx))
            Next jx
            PrintLine(id, straa)
        Next j

        FileClose(id)
        Stop
    End Sub
    ''' <summary>
    ''' Diagnostic dump of two eight-entry node lists, kbuf and kbbuf, one per line. It uses the
    ''' same file name as Debug1, so it replaces that dump, and it ends with Stop.
    ''' </summary>
    Private Sub Debug2(ByVal kbuf() As Integer, ByVal kbbuf() As Integer)
        Dim DirectoryName, FileName As String
        Dim i, id As Integer
        id = FreeFile()
        DirectoryName = DirOpen
        FileName = DirectoryName + "\ElMa3DCal4debug1.dat"
        FileOpen(id, FileName, OpenMode.Output)
        Dim straa As String = "２つの面の節点番号"
        WriteLine(id, straa)
        WriteLine(id, "面１")

        straa = Str(kbuf(1))
        For i = 2 To 8
            straa += ",  " + Str(kbuf(i))
        Next i
        PrintLine(id, straa)
        WriteLine(id, "面２")
        straa = Str(kbbuf(1))
        For i = 2 To 8
            straa += ",  " + Str(kbbuf(i))
        Next i
        PrintLine(id, straa)

        FileClose(id)
        Stop
    End Sub

    ''' <summary>
    ''' Eddy loss per material: for elements with DataMat(,2) &gt; 0, the integral of the square of
    ''' the interpolated nodal values times 1/DataMat(,2). TE takes TUvec(Kcomp(node)), which holds |J| only after ResFile4
    ''' has run, so this must follow ResFile4.
    ''' </summary>
    Private Sub EddyPower()
        Dim i, j, jj, jx, jy, jz, k, kx As Integer
        Dim ie, ms As Integer
        Dim cyc, do1, do2, da, v1, rs, w1, w2, w3 As Double

        ' ReDim clears the sums, so each call starts every material from zero.
        ReDim WEddy(Nmat)
        If KindElem = 0 Then '６面体要素の場合
            j = 20 '２次形状関数
        End If

        Application.DoEvents()
        k = 0
        For ie = 1 To Nelem
            '材料番号の参照
            ms = NumMat(ie)
            rs = DataMat(ms, 2)
            ' A material with rs of zero or below adds nothing, and its WEddy entry stays 0.
            If rs > 0 Then
                cyc = 1 / rs
                For i = 1 To j
                    jj = NNelem(ie, i) '要素の節点番号の参照 
                    XE(i) = Xdata(jj)
                    YE(i) = Ydata(jj)
                    ZE(i) = Zdata(jj)
                    TE(i) = TUvec(Kcomp(jj)) '準定常場の渦電流密度
                Next i
                v1 = 0
                If KindElem = 0 Then '６面体要素の場合
                    kx = 0
                    For jx = 1 To Ngaus
                        w1 = PosGaus(jx)
                        For jy = 1 To Ngaus
                            w2 = PosGaus(jy)
                            For jz = 1 To Ngaus
                                kx = kx + 1 '積分点番号
                                w3 = PosGaus(jz)
                                ' ShapeFunc sets Shape for this Gauss point. JacobElem, called
                                ' after it with the point number kx, returns da, the determinant
                                ' used as the volume factor, so the two calls must stay in this
                                ' order.
                                Call ShapeFunc(1, w1, w2, w3)
                                Call JacobElem(ie, 1, kx, da)
                                do1 = da * WeightG(jx) * WeightG(jy) * WeightG(jz)
                                do2 = 0
                                For i = 1 To 20
                                    '要素内の各節点の渦電流密度を補間
                                    do2 = do2 + Shape(i) * TE(i)
                                Next i
                                ' Adds the squared interpolated value times the weighted volume,
                                ' so v1 becomes the element integral of the square. Example: a
                                ' constant value of 2 over an element of volume 1 gives v1 = 4.
                                v1 = v1 + do2 * do2 * do1
                            Next jz
                        Next jy
                    Next jx
                End If
                ' Example: rs = 0.5 gives cyc = 2, so this element adds 2*v1 to its material's
                ' total.
                WEddy(ms) = WEddy(ms) + cyc * v1
            End If
            If k < 99 Then
                k = k + 1
            Else
                Application.DoEvents()
                k = 0
            End If
        Next ie

    End Sub

    ''' <summary>
    ''' Adds minus the gradient of the nodal scalar in Tf, taken at node k of element ie, to hx, hy
    ''' and hz. The gradient is formed at each of the 27 Gauss points and carried to the node
    ''' through row j1 of Tr. k must be a node of ie; the caller sums the results over elements and
    ''' averages them. After j1 is found, the argument k is reused as the Gauss point counter.
    ''' </summary>
    Private Sub ElecField(ByVal ie As Integer, ByVal k As Integer, ByRef hx As Double, _
                          ByRef hy As Double, ByRef hz As Double)
        Dim i, j, jj, jx, jy, jz, j1, k1, kp, kq As Integer
        Dim det, w1, w2, w3 As Double
        Dim dex, dey, dez, A1x, A1y, A1z As Double
        Dim Shf(27), Shf2(27), Shf3(27) As Double

        If KindElem = 0 Then '６面体要素の場合
            k1 = 27
            kp = 20 '２次形状関数
        End If

        '要素の節点ループ
        For i = 1 To kp
            '要素の節点番号の参照
            j = NNelem(ie, i)
            ' j1 records the local position of node k and is the Tr row used below.
            If j = k Then
                j1 = i
            End If
            XE(i) = Xdata(j)
            YE(i) = Ydata(j)
            ZE(i) = Zdata(j)
            '各成分の解
            jj = Kcomp(j)
            ' The reduced number is read with Kcomp(j) as the Lcomp index, which is the
            ' one-variable-per-node layout of the scalar potential. A fixed-zero node reads Tf(0),
            ' which VectorCalc has already cleared.
            TE(i) = Tf(Lcomp(jj))
        Next i
        If KindElem = 0 Then '６面体要素の場合
            ' From here k counts the Gauss points 1 to 27 in jx, jy, jz order, the order in which
            ' the columns of Tr are indexed.
            k = 0
            For jx = 1 To Ngaus
                w1 = PosGaus(jx)
                For jy = 1 To Ngaus
                    w2 = PosGaus(jy)
                    For jz = 1 To Ngaus
                        k = k + 1 '積分点番号
                        w3 = PosGaus(jz)
                        Call ShapeFunc(1, w1, w2, w3)
                        Call JacobElemC(ie, k, kq, det)

                        dex = 0
                        dey = 0
                        dez = 0
                        For i = 1 To 20
                            '電界（各成分）の計算
                            dex = dex + Dx(i) * TE(i)
                            dey = dey + Dy(i) * TE(i)
                            dez = dez + Dz(i) * TE(i)
                        Next i
                        '積分点の電界（ｘ、ｙ、ｚ成分）
                        Shf(k) = Shf(k) + dex
                        Shf2(k) = Shf2(k) + dey
                        Shf3(k) = Shf3(k) + dez
                    Next jz
                Next jy
            Next jx
        End If

        A1x = 0
        A1y = 0
        A1z = 0

        ' The weighted sum of the 27 point gradients with Tr(j1, i) gives the gradient at the
        ' node.
        For i = 1 To k1 '積分点 
            dex = Tr(j1, i)
            A1x = A1x + dex * Shf(i)
            A1y = A1y + dex * Shf2(i)
            A1z = A1z + dex * Shf3(i)
        Next i

        ' Subtracting adds the field, minus the gradient, to the running totals, so the results
        ' from several elements accumulate in the caller's variables.
        hx = hx - A1x
        hy = hy - A1y
        hz = hz - A1z

    End Sub

    ''' <summary>
    ''' Writes the force on each nodal point charge. The field at the charge's node is averaged over
    ''' every element that holds the node and then multiplied by QelecP. It needs the solved Tf and
    ''' must run while SwK is open.
    ''' </summary>
    Private Sub ElecForce()
        Dim i, j, k, kp, kx As Integer
        Dim jo As Integer
        Dim fnb, fnc, fz1, fnall, fx, fy, fz As Double
        Dim strb, stra As String

        strb = "＜電荷番号, 節点番号、Ｆcx、Ｆcy、Ｆcz、Ｆcall（絶対値）＞"

        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊ 節点電荷が受けるクーロン力 ＊＊")
        SwK.WriteLine(strb)

        If KindElem = 0 Then '６面体要素の場合
            kp = 20 '２次形状関数
        End If

        For kx = 1 To NelecP
            jo = KelecP(kx)
            '節点に共有する要素探索
            k = 0
            fx = 0
            fy = 0
            fz = 0
            For i = 1 To Nelem
                For j = 1 To kp
                    If NNelem(i, j) = jo Then
                        Call ElecField(i, jo, fx, fy, fz)
                        k = k + 1
                        ' Leaves this element once the node is found, so each element adds exactly
                        ' one field sample.
                        Exit For
                    End If
                Next j
            Next i

            ' Dividing by k turns the sum into the mean over the elements. Example: two elements
            ' giving Ex = 3 and 5, with QelecP = 2, yield fnb = 2*8/2 = 8.
            fnb = QelecP(kx) * fx / k
            fnc = QelecP(kx) * fy / k
            fz1 = QelecP(kx) * fz / k
            fnall = Math.Sqrt(fnb * fnb + fnc * fnc + fz1 * fz1)

            stra = Space(6) + Str(kx) + ",  " + Str(jo)
            stra = stra + ",  " + Str(CSng(fnb)) + ",  " + Str(CSng(fnc))
            stra = stra + ",  " + Str(CSng(fz1)) + ",  " + Str(CSng(fnall))
            SwK.WriteLine(stra)
        Next kx

    End Sub

    ''' <summary>
    ''' For each material with a nonzero DataMat(,2), writes the volume integral of DataMat(,2)
    ''' times the field (minus the gradient of the Tf potential) over that material's elements, with
    ''' the three components and the magnitude. The header is printed only when at least one such
    ''' material exists.
    ''' </summary>
    Private Sub ElecForce2()
        Dim strb, stra As String
        Dim i, kx, k, kw As Integer
        Dim rs As Single
        Dim fall As Double
        Dim fbuf(3) As Double

        kw = 0
        For i = 1 To Nmat
            rs = DataMat(i, 2)
            ' kw flags that at least one material has a nonzero value; without one, no section is
            ' written.
            If rs <> 0 Then kw = 1 : Exit For '導電材料決定
        Next i

        If kw <> 0 Then
            strb = "＜材料番号、Ｆcvx、Ｆcvy、Ｆcvz、Ｆcvall（絶対値）＞"

            SwK.WriteLine("-----------------------------------------------")
            SwK.WriteLine("＊＊ 電荷部が受けるクーロン力 ＊＊")
            SwK.WriteLine(strb)

            For kx = 1 To Nmat
                rs = DataMat(kx, 2)
                If rs <> 0 Then
                    ' fbuf is cleared for each material because ElemMatrixQF only adds to it.
                    For i = 1 To 3
                        fbuf(i) = 0
                    Next i
                    Application.DoEvents()
                    k = 0
                    For i = 1 To Nelem '全要素のループ（全要素選択）
                        If NumMat(i) = kx Then '材料番号の参照
                            Call ElemMatrixQF(i, rs, fbuf)
                            If k < 99 Then
                                k = k + 1
                            Else
                                Application.DoEvents()
                                k = 0
                            End If
                        End If
                    Next i

                    stra = Space(6) + Str(kx)
                    fall = 0
                    For i = 1 To 3
                        stra = stra + ",  " + Str(CSng(fbuf(i)))
                        ' fall collects the squared components, and its root is the magnitude; for
                        ' example (3, 4, 0) gives 5.
                        fall = fall + fbuf(i) ^ 2
                    Next i
                    fall = Math.Sqrt(fall)
                    stra = stra + ",  " + Str(CSng(fall))
                    SwK.WriteLine(stra)

                End If
            Next kx
        End If

    End Sub

    ''' <summary>
    ''' Builds the element matrix of element ie for the scalar cases (KindField 0 and 1) and the
    ''' vector-potential case (KindField 2): a coefficient p times the integral of grad N_i · grad
    ''' N_j, placed on each of the three components for KindField 2. Only entries with column ≥ row
    ''' are filled, which is all that Store reads. Finally it fills NPrefer with the reduced number
    ''' of each local variable, so Store must follow it for the same element.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal iter As Integer)
        Dim i, jx, jy, jz, jxx, k, kp, kq, kr, kc, kx, ky As Integer
        Dim mi As Integer, mp As Integer
        Dim do1, do2, p, shv, det, w1, w2, w3 As Double

        If KindElem = 0 Then '６面体要素の場合
            kp = 20 '２次形状関数
        End If

        For i = 1 To kp
            mi = NNelem(ie, i) '節点番号
            XE(i) = Xdata(mi)
            YE(i) = Ydata(mi)
            ZE(i) = Zdata(mi)
            ' TEA gets each node's TUA magnitude from the previous VectorCalc; on the first
            ' iteration TUA is still all zeros.
            TEA(i) = TUA(Kcomp(mi))
        Next i

        '要素積分マトリックス要素

        For i = 1 To Nvar
            ' Ek is cleared because the Gauss loop only adds to it.
            For jx = 1 To Nvar
                Ek(i, jx) = 0
            Next jx
        Next i

        mp = NumMat(ie)
        ' For KindField 0, p is the material's DataMat(,1), constant over the element. The other
        ' kinds set p at each Gauss point below.
        If KindField = 0 Then
            p = DataMat(mp, 1)   '(ε)
        End If

        If KindElem = 0 Then '６面体要素の場合
            k = 0
            For jx = 1 To Ngaus
                w1 = PosGaus(jx)
                For jy = 1 To Ngaus
                    w2 = PosGaus(jy)
                    For jz = 1 To Ngaus
                        k = k + 1 '積分点番号
                        w3 = PosGaus(jz)
                        Call ShapeFunc(1, w1, w2, w3)
                        Call JacobElemC(ie, k, kq, det)

                        do1 = det * WeightG(jx) * WeightG(jy) * WeightG(jz)
                        ' StateCalc takes shv = TGA(k) at this Gauss point and sets p; for
                        ' KindField 2, p is then inverted. Kmag materials use 1/Rmyu(KMenv, 0)
                        ' instead.
                        If KindField > 0 Then
                            If Kmag(mp) = 0 Then
                                'ダイアディック透磁率デ−タの磁束密度の参照
                                shv = TGA(k)
                                'μの計算
                                Call StateCalc(mp, p, shv)
                                If KindField = 2 Then p = 1 / p '電流のある場合
                            Else
                                p = 1 / Rmyu(KMenv, 0)
                            End If
                        End If

                        '積分項
                        For kx = 1 To 20
                            ' ky starts at kx. The upper triangle is enough because the term is
                            ' symmetric in kx and ky, and Store places each pair in the upper
                            ' band.
                            For ky = kx To 20
                                '要素内部積分（１/ｍ or ε・∫grad N・grad N）
                                do2 = p * (Dx(kx) * Dx(ky) + Dy(kx) * Dy(ky) + Dz(kx) * Dz(ky)) * do1

                                If KindField < 2 Then
                                    Ek(kx, ky) = Ek(kx, ky) + do2
                                Else
                                    'ベクトルポテンシャルの場合
                                    kr = Ndim * (kx - 1)
                                    ' For KindField 2 (Ndim = 3), the same scalar term goes on the
                                    ' diagonal of each component block: component c of nodes kx
                                    ' and ky sits at rows 3(kx-1)+c and 3(ky-1)+c. Example: kx =
                                    ' 2, ky = 5, c = 1 lands at Ek(4, 13).
                                    kc = Ndim * (ky - 1)
                                    For jxx = 1 To 3 '各成分
                                        kr = kr + 1
                                        kc = kc + 1
                                        Ek(kr, kc) = Ek(kr, kc) + do2
                                    Next jxx
                                End If

                            Next ky
                        Next kx

                    Next jz
                Next jy
            Next jx
        End If

        ' NPrefer lists the reduced numbers in the same node-major, component-minor order as the
        ' rows of Ek. A 0 marks a fixed-zero variable, which Store skips.
        kc = 0
        For i = 1 To kp
            '要素の節点参照
            mi = NNelem(ie, i) '節点番号参照
            kr = Ndim * (Kcomp(mi) - 1)
            For jx = 1 To Ndim
                kc = kc + 1
                kr = kr + 1
                NPrefer(kc) = Lcomp(kr) '縮小マトリックスの変数番号
            Next jx
        Next i

    End Sub

    ''' <summary>
    ''' Builds the eddy-current element matrix (KindField 3). Each node has eight variables: the x,
    ''' y and z parts of A and then φ, each as a pair (odd slot, even slot). The blocks are 1/μ
    ''' grad·grad on A, a 2π·Cycle·σ N·N term that couples the two slots of each A pair with
    ''' opposite signs, σ N ∂N between A and φ, 2π·Cycle·σ N ∂N between φ and A, and σ grad·grad on
    ''' φ. Because these blocks differ, the matrix is stored as a full band.
    ''' </summary>
    Private Sub ElemMatrixC(ByVal ie As Integer, ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, _
                            ByVal i2 As Integer, ByRef kset As Integer)
        Dim i, ip, ip1, ip2, icx, j, jx, jy, jz As Integer
        Dim jxx, k, kr, kc, kx As Integer
        Dim ix, ix1, iy, jy1 As Integer
        Dim mi, nd As Integer
        Dim rr, dtx, pa, da, hy, det, w1, w2, w3 As Double
        Dim de2, de3 As Double
        Dim rw, omg As Double

        If KindElem = 0 Then '６面体要素の場合
            k = 20 '２次形状関数
        End If

        kr = 0
        For j = 1 To k
            mi = NNelem(ie, j) '節点番号参照
            kc = Ndim * (Kcomp(mi) - 1)
            For jx = 1 To Ndim
                kr = kr + 1
                kc = kc + 1
                NPrefer(kr) = Lcomp(kc) '縮小マトリックスの変数番号
            Next jx
        Next j

        ' In the split solve, kset = 1 tells the caller to store this element. An element with
        ' none of its reduced numbers in the block window returns kset = 0 before any integration.
        If NDmatrix > 1 Then
            'ＦＥＭ行列分割計算
            kset = 1
            ip = 0
            ' The window runs from mh-1 rows before the block's first stored row (clamped to 1) up
            ' to its last stored row. Example: nbase = 200, i1 = 79, i2 = 135, mh = 40 gives rows
            ' 240 to 335.
            ip1 = nbase + i1 - mh + 1
            If ip1 < 1 Then ip1 = 1
            ip2 = nbase + i2
            For i = 1 To Nvar
                icx = NPrefer(i)
                If ip1 <= icx And icx <= ip2 Then
                    ip = 1
                    Exit For
                End If
            Next i
            ' No variable falls in the window, so Ek keeps its old contents and the caller skips
            ' StoreAD for this element.
            If ip = 0 Then
                kset = 0
                Exit Sub
            End If
        End If

        For j = 1 To k
            '要素の節点参照
            mi = NNelem(ie, j) '節点番号参照
            XE(j) = Xdata(mi)
            YE(j) = Ydata(mi)
            ZE(j) = Zdata(mi)
        Next j

        '要素積分マトリックス要素
        For i = 1 To Nvar
            For jx = 1 To Nvar
                Ek(i, jx) = 0
            Next jx
        Next i

        nd = NumMat(ie)
        ' rr, dtx and pa are constant over the element: 1/DataMat(,1), DataMat(,2) and
        ' 2π·Cycle·DataMat(,2), where 6.283185 is 2π.
        rr = 1 / DataMat(nd, 1)  '(1/μ)
        dtx = DataMat(nd, 2)     '導電率σ
        pa = 6.283185F * Cycle * dtx

        If KindElem = 0 Then '６面体要素の場合
            kx = 0
            For jx = 1 To Ngaus
                w1 = PosGaus(jx)
                For jy = 1 To Ngaus
                    w2 = PosGaus(jy)
                    For jz = 1 To Ngaus
                        kx = kx + 1 '積分点番号
                        w3 = PosGaus(jz)
                        Call ShapeFunc(1, w1, w2, w3)
                        Call JacobElem(ie, 1, kx, det)

                        da = det * WeightG(jx) * WeightG(jy) * WeightG(jz)

                        '定式化
                        For ix = 1 To 20
                            ' de2 and de3 fold the row node's shape value and the volume factor
                            ' into σ and 2π·Cycle·σ, and are reused for every iy.
                            de2 = dtx * Shape(ix) * da
                            de3 = pa * Shape(ix) * da
                            ix1 = Ndim * (ix - 1) '各要素の各節点

                            For iy = 1 To 20

                                jy1 = Ndim * (iy - 1)
                                '節点項
                                hy = Dx(ix) * Dx(iy) + Dy(ix) * Dy(iy) + Dz(ix) * Dz(iy)
                                ' ip1 and ip2 start one before the first pair and step by 2,
                                ' visiting the odd slots 1, 3 and 5 (x, y, z of A), with the even
                                ' partner at +1. Example: ix = 2 gives ix1 = 16, so rows 17/18,
                                ' 19/20 and 21/22.
                                ip1 = ix1 - 1
                                ip2 = jy1 - 1
                                rw = rr * hy * da
                                omg = de3 * Shape(iy)
                                For jxx = 1 To 3
                                    ip1 = ip1 + 2
                                    ip2 = ip2 + 2
                                    ' The same 1/μ grad·grad term goes on both slots of a pair.
                                    ' The N·N term joins the two slots with opposite signs: −omg
                                    ' at odd row and even column, +omg at even row and odd column.
                                    Ek(ip1, ip2) = Ek(ip1, ip2) + rw
                                    Ek(ip1 + 1, ip2 + 1) = Ek(ip1 + 1, ip2 + 1) + rw
                                    Ek(ip1, ip2 + 1) = Ek(ip1, ip2 + 1) - omg
                                    Ek(ip1 + 1, ip2) = Ek(ip1 + 1, ip2) + omg
                                Next jxx

                                ip1 = ix1 - 1
                                ' ip2 fixed at jy1 + 7 addresses node iy's φ pair (slots 7 and 8).
                                ' Each A component row is tied to it through σ N_ix times the
                                ' derivative of N_iy in that direction.
                                ip2 = jy1 + 7
                                For jxx = 1 To 3
                                    ip1 = ip1 + 2
                                    Select Case jxx
                                        Case 1 : rw = de2 * Dx(iy)
                                        Case 2 : rw = de2 * Dy(iy)
                                        Case 3 : rw = de2 * Dz(iy)
                                    End Select
                                    Ek(ip1, ip2) = Ek(ip1, ip2) + rw
                                    Ek(ip1 + 1, ip2 + 1) = Ek(ip1 + 1, ip2 + 1) + rw
                                Next jxx

                                ' Rows of node ix's φ pair against the A pairs of node iy. The
                                ' scaled derivative enters the odd φ row at the even A column and,
                                ' negated, the even φ row at the odd A column.
                                ip1 = ix1 + 7
                                ip2 = jy1 - 1
                                For jxx = 1 To 3
                                    ip2 = ip2 + 2
                                    Select Case jxx
                                        Case 1 : rw = de3 * Dx(iy)
                                        Case 2 : rw = de3 * Dy(iy)
                                        Case 3 : rw = de3 * Dz(iy)
                                    End Select
                                    Ek(ip1, ip2 + 1) = Ek(ip1, ip2 + 1) + rw
                                    Ek(ip1 + 1, ip2) = Ek(ip1 + 1, ip2) - rw
                                Next jxx

                                ' σ grad·grad on the φ pair, with the same value on both slots.
                                rw = dtx * hy * da
                                ip1 = ix1 + 7
                                ip2 = jy1 + 7
                                Ek(ip1, ip2) = Ek(ip1, ip2) + rw
                                Ek(ip1 + 1, ip2 + 1) = Ek(ip1 + 1, ip2 + 1) + rw

                            Next iy
                        Next ix

                    Next jz
                Next jy
            Next jx
        End If

    End Sub

    ''' <summary>
    ''' Adds to fbuf the volume integral over element ie of J × B. B is interpolated from the nodal
    ''' TUvec values, and J is constant over the element: the three DataMat values for KindJdef 0,
    ''' otherwise DataMat(,2) times the direction that Surf2Vector gives for face DataMat(,1). fbuf
    ''' is not cleared here, so the caller can sum over many elements.
    ''' </summary>
    Private Sub ElemMatrixF(ByVal ie As Integer, ByVal imat As Integer, ByRef fbuf() As Double)
        '材料番号imatの電流密度と節点の磁束密度から要素内で作用するローレンツ力を求める

        Dim clx, cmx, cnx, gq As Double
        Dim mi, j, jj, jx, jy, jz, k As Integer
        Dim det, w1, w2, w3 As Double

        Dim dex(20) As Double
        Dim dey(20) As Double
        Dim dez(20) As Double

        Dim csu, cvy, cvz As Double
        Dim fobuf(3) As Double

        If KindElem = 0 Then '６面体要素の場合
            k = 20 '２次形状関数
        End If

        For j = 1 To k
            '要素の節点ループ
            mi = NNelem(ie, j)
            XE(j) = Xdata(mi)
            YE(j) = Ydata(mi)
            ZE(j) = Zdata(mi)
            jj = Kcomp(mi)
            ' TUvec holds three components per renumbered node for KindField < 3.
            jx = 3 * (jj - 1)
            dex(j) = TUvec(jx + 1)
            dey(j) = TUvec(jx + 2)
            dez(j) = TUvec(jx + 3)
        Next j

        If KindJdef(imat) = 0 Then
            clx = DataMat(imat, 1)
            cmx = DataMat(imat, 2)
            cnx = DataMat(imat, 3)
        Else
            ' In this branch mi holds a face number taken from DataMat, not a node number.
            mi = DataMat(imat, 1)
            Call Surf2Vector(ie, mi, fobuf)
            gq = DataMat(imat, 2)
            clx = gq * fobuf(1)
            cmx = gq * fobuf(2)
            cnx = gq * fobuf(3)
        End If

        If KindElem = 0 Then '６面体要素の場合
            k = 0
            For jx = 1 To Ngaus
                w1 = PosGaus(jx)
                For jy = 1 To Ngaus
                    w2 = PosGaus(jy)
                    For jz = 1 To Ngaus
                        w3 = PosGaus(jz)
                        k = k + 1 '積分点番号
                        Call ShapeFunc(1, w1, w2, w3)
                        Call JacobElem(ie, 0, k, det)
                        det = det * WeightG(jx) * WeightG(jy) * WeightG(jz)

                        csu = 0
                        cvy = 0
                        cvz = 0
                        For jj = 1 To 20
                            '要素内の磁束密度を補間
                            csu = csu + Shape(jj) * dex(jj)
                            cvy = cvy + Shape(jj) * dey(jj)
                            cvz = cvz + Shape(jj) * dez(jj)
                        Next jj

                        '電磁力
                        fbuf(1) = fbuf(1) + (cmx * cvz - cnx * cvy) * det
                        ' These are the cross-product components, x = Jy·Bz − Jz·By and so on.
                        ' Example: J = (0, 0, 1) and B = (1, 0, 0) add (0, 1, 0) times the volume
                        ' factor.
                        fbuf(2) = fbuf(2) + (cnx * csu - clx * cvz) * det
                        fbuf(3) = fbuf(3) + (clx * cvy - cmx * csu) * det

                    Next jz
                Next jy
            Next jx
        End If

    End Sub

    ''' <summary>
    ''' Adds to fbuf the integral over element ie of −qb·grad φ, where φ is the solved scalar in Tf.
    ''' ElecForce2 calls it for each element and clears fbuf for each material.
    ''' </summary>
    Private Sub ElemMatrixQF(ByVal ie As Integer, ByVal qb As Single, ByRef fbuf() As Double)
        Dim i, j, jx, jy, jz, k As Integer
        Dim mi As Integer
        Dim csu, cvy, cvz, det, w1, w2, w3 As Double

        If KindElem = 0 Then '６面体要素の場合
            k = 20 '２次形状関数
        End If

        For j = 1 To k
            '要素の節点ループ
            mi = NNelem(ie, j)
            XE(j) = Xdata(mi)
            YE(j) = Ydata(mi)
            ZE(j) = Zdata(mi)
            ' One variable per node: Kcomp(mi) is used directly as the Lcomp index.
            i = Kcomp(mi)
            jy = Lcomp(i)
            TE(j) = Tf(jy)
        Next j

        If KindElem = 0 Then '６面体要素の場合
            k = 0
            For jx = 1 To Ngaus
                w1 = PosGaus(jx)
                For jy = 1 To Ngaus
                    w2 = PosGaus(jy)
                    For jz = 1 To Ngaus
                        w3 = PosGaus(jz)
                        k = k + 1 '積分点番号
                        Call ShapeFunc(1, w1, w2, w3)
                        Call JacobElem(ie, 0, k, det)
                        det = det * WeightG(jx) * WeightG(jy) * WeightG(jz)

                        csu = 0
                        cvy = 0
                        cvz = 0
                        For j = 1 To 20
                            '要素内の各節点の電界を補間
                            csu = csu + Dx(j) * TE(j)
                            cvy = cvy + Dy(j) * TE(j)
                            cvz = cvz + Dz(j) * TE(j)
                        Next j

                        '電磁力
                        fbuf(1) = fbuf(1) - qb * csu * det
                        ' The minus sign applies the field as minus the gradient. A potential that
                        ' rises along x therefore gives a force toward −x when qb is positive.
                        fbuf(2) = fbuf(2) - qb * cvy * det
                        fbuf(3) = fbuf(3) - qb * cvz * det

                    Next jz
                Next jy
            Next jx
        End If
    End Sub

    ''' <summary>
    ''' Post-processes one element. At each of the 27 Gauss points it forms the field from the
    ''' solved Tf, carries the values to the 20 nodes with Tr, and adds them into TUvec (and into
    ''' TUvec2 for KindField 3) at each node's Kcomp slot. VectorCalc clears those arrays before the
    ''' element loop and divides by the element counts after it.
    ''' </summary>
    Private Sub ElemMatrixV(ByVal ie As Integer)
        Dim cux(6), cuy(6) As Double
        Dim dux(27, 6), duy(27, 6) As Double
        Dim i, j, jj, jy, jz As Integer
        Dim mi, mp, jx, k, kx, jxx As Integer
        Dim kp, kv, k1, k2 As Integer
        Dim det, do1, do2, w1, w2, w3 As Double
        Dim omg, rs, shv, ky As Double

        If KindElem = 0 Then '６面体要素の場合
            k1 = 27
            k2 = 20
        End If

        For j = 1 To k2
            '要素の節点の参照
            mi = NNelem(ie, j)
            XE(j) = Xdata(mi)
            YE(j) = Ydata(mi)
            ZE(j) = Zdata(mi)

            '各成分の解（静磁界有り）
            If KindField = 1 Then TEA(j) = TUA(Kcomp(mi))

            jx = Ndim * (j - 1)
            kx = Ndim * (Kcomp(mi) - 1)
            For jxx = 1 To Ndim
                ' TE gets Ndim values per node in local order. Fixed-zero variables read Tf(0),
                ' which VectorCalc has just set to 0.
                TE(jx + jxx) = Tf(Lcomp(kx + jxx))
            Next jxx
        Next j

        mp = NumMat(ie)
        If KindField > 0 Then
            ' rs starts at 1 for the magnetic kinds, and for KindField 1 StateCalc replaces it at
            ' each Gauss point. For KindField 0, rs is DataMat(,1).
            rs = 1
        Else
            rs = DataMat(mp, 1) '(ε)
        End If
        If KindField = 3 Then
            ' ky (σ) and omg (2π·Cycle) are needed only for KindField 3. A nonconducting material
            ' has ky = 0, which zeroes cuy.
            ky = DataMat(mp, 2) '導電率σ
            omg = 6.283185F * Cycle
        End If

        If KindElem = 0 Then '６面体要素の場合
            k = 0
            For jx = 1 To Ngaus
                w1 = PosGaus(jx)
                For jy = 1 To Ngaus
                    w2 = PosGaus(jy)
                    For jz = 1 To Ngaus
                        k = k + 1 '積分点番号
                        w3 = PosGaus(jz)
                        Call ShapeFunc(1, w1, w2, w3)
                        Call JacobElemC(ie, k, kp, det)

                        For i = 1 To 6
                            cux(i) = 0
                            cuy(i) = 0
                        Next i

                        ' KindField 0 and 1: cux(1..3) is minus the gradient of the scalar, scaled
                        ' later by rs. KindField 2: cux is curl A, from three values per node.
                        ' KindField 3: cux holds curl A and cuy the current density, each as six
                        ' values (x, y and z pairs).
                        If KindField < 3 Then
                            If KindField < 2 Then
                                For i = 1 To 20
                                    For jj = 1 To 3
                                        Select Case jj
                                            Case 1 : do1 = Dx(i) * TE(i)
                                            Case 2 : do1 = Dy(i) * TE(i)
                                            Case 3 : do1 = Dz(i) * TE(i)
                                        End Select
                                        cux(jj) = cux(jj) - do1
                                    Next jj
                                Next i
                            Else
                                For i = 1 To 20
                                    kv = 3 * (i - 1) '各要素の各節点
                                    For jj = 1 To 3
                                        Select Case jj
                                            ' Curl components from three values per node: x =
                                            ' ∂Az/∂y − ∂Ay/∂z, using TE(kv+3) and TE(kv+2), and
                                            ' the others follow cyclically.
                                            Case 1 : do1 = Dy(i) * TE(kv + 3) - Dz(i) * TE(kv + 2)
                                            Case 2 : do1 = Dz(i) * TE(kv + 1) - Dx(i) * TE(kv + 3)
                                            Case 3 : do1 = Dx(i) * TE(kv + 2) - Dy(i) * TE(kv + 1)
                                        End Select
                                        cux(jj) = cux(jj) + do1
                                    Next jj
                                Next i
                            End If
                        Else
                            For i = 1 To 20 '｛渦電流ある場合｝
                                kv = 8 * (i - 1) '各要素の各節点
                                For jj = 1 To 3
                                    Select Case jj
                                        Case 1
                                            '(curl A)の計算
                                            do1 = Dy(i) * TE(kv + 5) - Dz(i) * TE(kv + 3)
                                            ' do1 uses the odd slots and do2 the even slots, so
                                            ' the two parts of curl A are formed separately. For
                                            ' x, that is ∂Az/∂y − ∂Ay/∂z from slots 5 and 3, and
                                            ' from slots 6 and 4.
                                            do2 = Dy(i) * TE(kv + 6) - Dz(i) * TE(kv + 4)
                                        Case 2
                                            do1 = Dz(i) * TE(kv + 1) - Dx(i) * TE(kv + 5)
                                            do2 = Dz(i) * TE(kv + 2) - Dx(i) * TE(kv + 6)
                                        Case 3
                                            do1 = Dx(i) * TE(kv + 3) - Dy(i) * TE(kv + 1)
                                            do2 = Dx(i) * TE(kv + 4) - Dy(i) * TE(kv + 2)
                                    End Select
                                    cux(2 * jj - 1) = cux(2 * jj - 1) + do1
                                    cux(2 * jj) = cux(2 * jj) + do2
                                Next jj
                                For jj = 1 To 3
                                    Select Case jj
                                        Case 1
                                            '(jωA + gradφ)の計算
                                            do1 = -Dx(i) * TE(kv + 7) + omg * Shape(i) * TE(kv + 2)
                                            ' Write a pair as a + ib. Then iω times it has parts
                                            ' −ω·b and ω·a, so the odd entry is −∂φ_a + ω·N·A_b
                                            ' and the even entry is −∂φ_b − ω·N·A_a. Together they
                                            ' are −(jωA + grad φ), split into its two parts.
                                            do2 = -Dx(i) * TE(kv + 8) - omg * Shape(i) * TE(kv + 1)
                                        Case 2
                                            do1 = -Dy(i) * TE(kv + 7) + omg * Shape(i) * TE(kv + 4)
                                            do2 = -Dy(i) * TE(kv + 8) - omg * Shape(i) * TE(kv + 3)
                                        Case 3
                                            do1 = -Dz(i) * TE(kv + 7) + omg * Shape(i) * TE(kv + 6)
                                            do2 = -Dz(i) * TE(kv + 8) - omg * Shape(i) * TE(kv + 5)
                                    End Select
                                    cuy(2 * jj - 1) = cuy(2 * jj - 1) + do1
                                    cuy(2 * jj) = cuy(2 * jj) + do2
                                Next jj
                            Next i
                        End If

                        ' For KindField 1, rs comes from StateCalc at the Gauss point value
                        ' TGA(k), so it can differ from point to point.
                        If KindField = 1 Then
                            'ダイアディック透磁率デ−タの磁束密度の参照
                            shv = TGA(k)
                            Call StateCalc(mp, rs, shv)
                        End If
                        ' KindField < 3 scales the three cux values by rs. KindField 3 scales cuy
                        ' by σ and leaves curl A unscaled.
                        If KindField < 3 Then
                            For jxx = 1 To 3
                                cux(jxx) = rs * cux(jxx)
                            Next jxx
                        Else
                            For jxx = 1 To 6
                                cuy(jxx) = ky * cuy(jxx)
                            Next jxx
                        End If

                        ' dux and duy are local and start at zero, so row k holds only this
                        ' point's values.
                        For i = 1 To 6
                            dux(k, i) = dux(k, i) + cux(i)
                            duy(k, i) = duy(k, i) + cuy(i)
                        Next i
                    Next jz
                Next jy
            Next jx
        End If

        For i = 1 To k2
            '要素の各節点にﾃﾞ-ﾀセット
            For jx = 1 To 6
                cux(jx) = 0
                cuy(jx) = 0
            Next jx
            ' Row i of Tr weights the 27 point values into the value at node i.
            For jy = 1 To k1 '積分点 
                do1 = Tr(i, jy)
                For jx = 1 To 6
                    cux(jx) = cux(jx) + do1 * dux(jy, jx)
                    cuy(jx) = cuy(jx) + do1 * duy(jy, jx)
                Next jx
            Next jy
            mi = NNelem(ie, i)
            ' Sums into the node's slots; a node shared by several elements is averaged later by
            ' Nw or Nw2.
            If KindField < 3 Then
                jx = 3 * (Kcomp(mi) - 1)
                For jy = 1 To 3
                    TUvec(jx + jy) = TUvec(jx + jy) + cux(jy)
                Next jy
            Else
                jx = 6 * (Kcomp(mi) - 1) '渦電流ある場合
                For jy = 1 To 6
                    TUvec(jx + jy) = TUvec(jx + jy) + cux(jy)
                    TUvec2(jx + jy) = TUvec2(jx + jy) + cuy(jy)
                Next jy
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Measures the two end faces of one element in a lead-out chain. da2 is the mean area of face
    ''' ms (DataMat(,3) of the material) and of its opposite face. dep is the mean face-centre value
    ''' of the even-slot A magnitude, times the centre-to-centre distance, times da2. depb is minus
    ''' the same product built from the odd-slot magnitude.
    ''' </summary>
    Private Sub ElemMatrixZ(ByVal ii As Integer, ByRef da2 As Double, ByRef dep As Double, ByRef depb As Double)
        Dim i1, i, i2, ix, jx, jz, kw, indx, jyi, jzi, i3, im, m1 As Integer
        Dim ms As Integer
        Dim ie(3), d(2), d1(2), sj, sk, da1 As Double
        Dim e(3), f(3) As Double
        Dim NNbuf(8) As Integer

        ms = DataMat(NumMat(ii), 3) '引き出し方向
        Dim it As Integer
        '入口、出口判定
        it = ms Mod 2
        ' Faces are paired 1-2, 3-4 and 5-6: an odd ms takes ms + 1 as the opposite face and an
        ' even ms takes ms − 1. Example: ms = 3 gives it = 4.
        If it = 0 Then
            it = ms - 1
        Else
            it = ms + 1
        End If

        For i1 = 1 To 20 '各種節点ループ
            i = NNelem(ii, i1) '要素の節点番号の参照
            XE(i1) = Xdata(i)
            YE(i1) = Ydata(i)
            ZE(i1) = Zdata(i)
            sj = 0
            sk = 0
            ' For each node, sj sums the squares of the odd slots of the three A pairs and sk sums
            ' those of the even slots, so TE and TEA are the magnitudes of the two parts of A.
            i2 = Ndim * (Kcomp(i) - 1)
            For ix = 1 To 3
                i2 = i2 + 1
                sj = sj + Tf(Lcomp(i2)) ^ 2
                i2 = i2 + 1
                sk = sk + Tf(Lcomp(i2)) ^ 2
            Next ix
            TE(i1) = Math.Sqrt(sj)
            TEA(i1) = Math.Sqrt(sk)
        Next i1

        da2 = 0
        For im = 1 To 2
            If im = 1 Then
                indx = ms
            Else
                indx = it
            End If

            ' SurfaceCond returns the face's eight local node positions in NNbuf and its plane in
            ' m1. It also leaves in ie the local coordinate that the Gauss loop below does not
            ' overwrite.
            Call SurfaceCond(indx, m1, NNbuf, ie)
            For i1 = 1 To 8
                ' Weights of −0.25 on odd positions and 0.5 on even positions give the value at
                ' the face centre of an eight-node face whose odd positions are corners. Example:
                ' all eight values 1 give −1 + 2 = 1.
                i = i1 Mod 2
                If i > 0 Then
                    sj = -0.25
                Else
                    sj = 0.5
                End If
                i2 = NNbuf(i1)
                If im = 1 Then
                    e(1) = e(1) + sj * XE(i2)
                    e(2) = e(2) + sj * YE(i2)
                    e(3) = e(3) + sj * ZE(i2)
                    d(1) = d(1) + sj * TE(i2)
                    d(2) = d(2) + sj * TEA(i2)
                Else
                    f(1) = f(1) + sj * XE(i2) '面中心の座標
                    f(2) = f(2) + sj * YE(i2)
                    f(3) = f(3) + sj * ZE(i2)
                    d1(1) = d1(1) + sj * TE(i2)
                    d1(2) = d1(2) + sj * TEA(i2)
                End If
            Next i1

            ' m1 selects which two local coordinates run over the Gauss points, and i3 is the one
            ' held fixed. After JacobElem2, the norm of column i3 of RinvJ times the two weights
            ' is the area element.
            Select Case m1 '縮小Ｒマトリックス面指定
                Case 1 : jyi = 1 : jzi = 2 : i3 = 3
                Case 2 : jyi = 1 : jzi = 3 : i3 = 2
                Case 3 : jyi = 2 : jzi = 3 : i3 = 1
            End Select
            kw = 0
            For jx = 1 To Ngaus
                ie(jyi) = PosGaus(jx)
                For jz = 1 To Ngaus
                    ie(jzi) = PosGaus(jz)
                    kw = kw + 1
                    Call ShapeFunc(1, ie(1), ie(2), ie(3))
                    Call JacobElem2(ii, kw, da1, NNbuf)
                    sj = 0
                    For i = 1 To 3
                        sk = RinvJ(i, i3)
                        sj = sj + sk * sk
                    Next i
                    sj = Math.Sqrt(sj) * WeightG(jx) * WeightG(jz)
                    da2 = da2 + sj
                Next jz
            Next jx
        Next im
        ' Half the sum over both faces is the mean end-face area.
        da2 = 0.5 * da2

        ' sk becomes the distance between the two face centres e and f.
        sk = 0
        For i = 1 To 3
            sj = f(i) - e(i)
            sk = sk + sj * sj
        Next i
        sk = Math.Sqrt(sk)
        ' Example: centre values 0.2 and 0.4, a distance of 0.5 and a mean area of 0.01 give dep =
        ' 0.5*0.6*0.5*0.01 = 0.0015.
        dep = 0.5 * (d(2) + d1(2)) * sk * da2
        depb = -0.5 * (d(1) + d1(1)) * sk * da2
    End Sub

    ''' <summary>
    ''' Convergence measures for the nonlinear loop. bb is the largest change |Tf − TfOld| over the
    ''' Neff unknowns, and bba is EpsCalc times the largest |Tf|; the Shown handler treats bba ≥ bb
    ''' as converged. Example: max |Tf| = 2 and EpsCalc = 0.001 give bba = 0.002, so a largest
    ''' change of 0.0015 passes.
    ''' </summary>
    Private Sub FluctCheck(ByRef bb As Double, ByRef bba As Double)
        Dim i As Integer
        Dim tmax As Double = 0
        Dim d1, d2 As Double

        bb = 0
        For i = 1 To Neff
            d1 = Math.Abs(Tf(i))
            d2 = Math.Abs(Tf(i) - TfOld(i))
            If d1 > tmax Then tmax = d1
            If d2 > bb Then bb = d2
        Next i
        bba = tmax * EpsCalc
    End Sub

    ''' <summary>
    ''' Adds the prescribed normal flux of each flux face to the right-hand side: Pnorm(i) times the
    ''' face integral of each face node's shape function is subtracted from that node's Tf entry. It
    ''' runs before assembly in every iteration, because the handler clears Tf at the end of each
    ''' iteration.
    ''' </summary>
    Private Sub FluxSet()
        Dim i, j, jj, ie, ks, kp, kc, jx, jz, jyi, jzi, i3, m1, mi, kw As Integer
        Dim sk, sj, da1, pn As Double
        Dim NNbuf(8) As Integer
        Dim pos(3) As Double

        If KindElem = 0 Then '６面体要素の場合
            kp = 20 '２次形状関数
        End If

        For i = 1 To Nflux
            ie = KsurfFlux(i, 1) '要素番号
            ks = KsurfFlux(i, 2) '面番号
            If KindElem = 0 Then
                ' SurfaceCond gives NNbuf as local positions 1 to 20 within the element, unlike
                ' SurfaceSet, whose entries are used as node numbers.
                Call SurfaceCond(ks, m1, NNbuf, pos)
            End If
            For j = 1 To kp
                mi = NNelem(ie, j)
                XE(j) = Xdata(mi)
                YE(j) = Ydata(mi)
                ZE(j) = Zdata(mi)
            Next j
            pn = Pnorm(i) '法線磁束
            If KindElem = 0 Then
                Select Case m1 '縮小Ｒマトリックス面指定
                    Case 1 : jyi = 1 : jzi = 2 : i3 = 3
                    Case 2 : jyi = 1 : jzi = 3 : i3 = 2
                    Case 3 : jyi = 2 : jzi = 3 : i3 = 1
                End Select
                kw = 0
                For jx = 1 To Ngaus
                    pos(jyi) = PosGaus(jx)
                    For jz = 1 To Ngaus
                        pos(jzi) = PosGaus(jz)
                        kw = kw + 1
                        Call ShapeFunc(1, pos(1), pos(2), pos(3))
                        Call JacobElem2(ie, kw, da1, NNbuf)
                        sj = 0
                        For jj = 1 To 3
                            sk = RinvJ(jj, i3)
                            sj = sj + sk * sk
                        Next jj
                        sj = Math.Sqrt(sj) * WeightG(jx) * WeightG(jz)
                        For jj = 1 To 8
                            mi = NNbuf(jj)
                            kc = Kcomp(NNelem(ie, mi))
                            ' One variable per node: the node's Kcomp is the Lcomp index. A
                            ' fixed-zero node writes into Tf(0), whose value is discarded.
                            Tf(Lcomp(kc)) = Tf(Lcomp(kc)) - pn * Shape(mi) * sj
                        Next jj
                    Next jz
                Next jx
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Writes the force on each current-carrying material, the sum of ElemMatrixF over its
    ''' elements. For KindJdef 0 a material counts when any of DataMat(,1..3) is nonzero; otherwise
    ''' it counts when DataMat(,2) is nonzero. It needs TUvec from VectorCalc.
    ''' </summary>
    Private Sub ForceCalc()
        Dim stra As String
        Dim kw, k, ie, im, j, j1, j2 As Integer
        Dim fa, fall As Double
        Dim fbuf(3) As Double

        stra = "＜材料番号、Ｆx、Ｆy、Ｆz、Ｆall（絶対値）＞"
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊ 電流部が受けるローレンツ力 ＊＊")
        SwK.WriteLine(stra)

        For im = 1 To Nmat
            If KindJdef(im) = 0 Then
                j1 = 1
                j2 = 3
            Else
                j1 = 2
                j2 = 2
            End If
            kw = 0
            For j = j1 To j2
                If DataMat(im, j) <> 0 Then
                    kw = 1
                    Exit For
                End If
            Next j
            If kw > 0 Then
                For j = 1 To 3
                    fbuf(j) = 0
                Next j
                Application.DoEvents()
                k = 0
                For ie = 1 To Nelem
                    If NumMat(ie) = im Then
                        Call ElemMatrixF(ie, im, fbuf)
                        If k < 99 Then
                            k = k + 1
                        Else
                            Application.DoEvents()
                            k = 0
                        End If
                    End If
                Next ie
                stra = Space(6) + Str(im)
                fa = 0
                For j = 1 To 3
                    stra = stra + ",  " + Str(CSng(fbuf(j)))
                    fa = fa + fbuf(j) ^ 2
                Next j
                fall = Math.Sqrt(fa)
                stra = stra + ",  " + Str(CSng(fall))
                SwK.WriteLine(stra)
            End If
        Next im
    End Sub

    ''' <summary>
    ''' For each current-carrying material (KindJdef &gt; 0 and DataMat(,4) ≠ 0), groups the
    ''' elements into chains along the lead-out face pair and sums ElemMatrixZ over each chain. Each
    ''' chain adds its mean element cross-section to Area(im), and ω times its dep and depb sums to
    ''' RImp and RImpb. After all chains, RIe = DataMat(,4)*Area, and both RImp values are divided
    ''' by Area.
    ''' </summary>
    Private Sub Impedance()
        Dim im, ie, ib, kw, k, je, ms, it, ic, ng As Integer
        Dim omg, da2, dep, depb, sa, sq, sp, cnt As Double
        Dim kbuf(8) As Integer
        Dim kbbuf(8) As Integer

        omg = 6.283185F * Cycle
        For im = 1 To Nmat
            If KindJdef(im) > 0 And DataMat(im, 4) <> 0 Then
                ms = DataMat(im, 3) '引き出し方向
                it = ms Mod 2
                If it = 0 Then
                    it = ms - 1
                Else
                    it = ms + 1
                End If
                ' A Dim with bounds inside the loop allocates a fresh, zeroed array for each
                ' material, so group marks never carry over from one material to the next.
                Dim Ngroup(Nelem) As Integer
                ng = 0
                Application.DoEvents()
                k = 0
                For ie = 1 To Nelem
                    ' Elements are taken in ascending order, and each unmarked element of the
                    ' material starts a new chain numbered ng.
                    If NumMat(ie) = im And Ngroup(ie) = 0 Then
                        '引き出し方向に連なる要素のグループ化
                        ng = ng + 1
                        Ngroup(ie) = ng
                        ib = ie
                        ' Follows the chain. Face it of the current end ib is compared with face
                        ' ms of each later-numbered, unmarked element of the same material; when
                        ' SurfCheck sets ic > 0, that element joins and becomes the new end. The
                        ' loop stops when no element matches.
                        Do
                            Call SurfaceSet(ib, it, kbbuf)
                            kw = 0
                            For je = ie + 1 To Nelem
                                If NumMat(je) = im And Ngroup(je) = 0 Then
                                    Call SurfaceSet(je, ms, kbuf)
                                    Call SurfCheck(ic, kbuf, kbbuf)
                                    If ic > 0 Then
                                        kw = 1
                                        Ngroup(je) = ng
                                        ib = je
                                        Exit For
                                    End If
                                End If
                            Next je
                        Loop While kw > 0
                        cnt = 0
                        sa = 0
                        sq = 0
                        sp = 0
                        For je = ie To Nelem
                            If Ngroup(je) = ng Then
                                cnt = cnt + 1
                                Call ElemMatrixZ(je, da2, dep, depb)
                                sa = sa + da2
                                sq = sq + dep
                                sp = sp + depb
                            End If
                        Next je
                        ' The chain's area is averaged over its elements, so three elements with
                        ' areas 1.0, 1.1 and 0.9 add 1.0, and separate chains add their areas
                        ' together.
                        sa = sa / cnt
                        Area(im) = Area(im) + sa
                        RImp(im) = RImp(im) + omg * sq
                        RImpb(im) = RImpb(im) + omg * sp
                    End If
                    If k < 99 Then
                        k = k + 1
                    Else
                        Application.DoEvents()
                        k = 0
                    End If
                Next ie
                ' Example: DataMat(,4) = 1e6 and Area = 2e-6 give RIe = 2.
                RIe(im) = DataMat(im, 4) * Area(im)
                RImp(im) = RImp(im) / Area(im)
                RImpb(im) = RImpb(im) / Area(im)
            End If
        Next im
    End Sub

    ''' <summary>
    ''' Prepares the reduced system. It sizes the element arrays and counts the elements per node.
    ''' It then decides, for every node variable, whether it is free, fixed at zero or fixed at a
    ''' nonzero value, numbers the free and nonzero-fixed variables 1 to Neff through Lcomp, and
    ''' lists the nonzero fixed values in KBfix and VBfix. Kcomp must already hold the final node
    ''' order, because the reduced numbers follow it.
    ''' </summary>
    Private Sub InitialSet1()
        Dim strd, stra As String
        Dim i, j, k, ie, jn, kd, ks, mi, nd, ns, nsf, np, kw As Integer
        Dim NNbuf(8) As Integer
        Dim Jfix(,) As Integer
        Dim Vfix(,) As Single
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        strd = ""
        stra = "初期設定処理1  "
        Call TimCal(1, strd)
        stra = stra + strd
        pt.Clear(System.Drawing.Color.White)
        pt.DrawString(stra, fnt, brs, 1, 1)

        ' Hexahedron counts: 6 faces, 8 nodes per face and 20 nodes per element.
        If KindElem = 0 Then '６面体要素の場合
            ns = 6
            nsf = 8
            np = 20
        End If

        ' Nvar is the number of variables per element and Nall the number over all nodes; for
        ' example, Ndim = 8 gives 160 and 8·Npoint.
        Nvar = Ndim * np
        Nall = Ndim * Npoint
        ReDim Ek(Nvar, Nvar)
        ReDim NPrefer(Nvar)
        ReDim Nw(Npoint)
        ReDim Kmag(Nmat)
        ReDim TE(Nvar)

        ' Marks magnetized materials: KindJdef 2 with any nonzero DataMat(,1..3), or KindJdef 3
        ' with DataMat(,1) > 0 and DataMat(,2) ≠ 0.
        If KindField = 2 Then
            '磁化のある材料
            For i = 1 To Nmat
                Select Case KindJdef(i)
                    Case 2
                        For j = 1 To 3
                            If DataMat(i, j) <> 0 Then
                                Kmag(i) = 1
                                Exit For
                            End If
                        Next j
                    Case 3
                        If DataMat(i, 1) > 0 And DataMat(i, 2) <> 0 Then
                            Kmag(i) = 1
                        End If
                End Select
            Next i
        End If

        If KindField = 3 Then
            ReDim Nw2(Npoint)
            ReDim Area(Nmat)
            ReDim RImp(Nmat)
            ReDim RImpb(Nmat)
            ReDim RIe(Nmat)
            ReDim RIeb(Nmat)
            For mi = 1 To Nmat
                ' Counts, per renumbered node, the elements of materials with DataMat(,2) > 0;
                ' VectorCalc averages the current density by this count.
                If DataMat(mi, 2) > 0 Then
                    For i = 1 To Nelem
                        If NumMat(i) = mi Then
                            For k = 1 To np
                                kd = Kcomp(NNelem(i, k))
                                Nw2(kd) = Nw2(kd) + 1
                            Next k
                        End If
                    Next i
                End If
            Next mi
        End If

        '節点を共有する要素数
        For ie = 1 To Nelem
            For k = 1 To np
                i = Kcomp(NNelem(ie, k))
                Nw(i) = Nw(i) + 1
            Next k
        Next ie

        ' nd is the number of conditions per node: Ndim for the static kinds, and 4 for eddy
        ' currents (the three A components and φ), each of which later covers a slot pair.
        If KindField < 3 Then
            nd = Ndim
        Else
            nd = 4
        End If
        ' Jfix codes: 0 no condition, 2 fixed by input, 1 fixed at zero automatically, −1 surface
        ' or flux face left free, −2 point left free. Only codes above 0 fix a variable; −1 and −2
        ' only keep the automatic fixing away.
        ReDim Jfix(Npoint, nd)
        ReDim Vfix(Npoint, nd)

        ' φ is fixed at zero on every node of an element with DataMat(,2) = 0, then released on
        ' every node of an element with a nonzero value. The release must come second so that
        ' nodes on the border between the two regions stay free.
        If KindField = 3 Then
            For ie = 1 To Nelem
                mi = NumMat(ie)
                If DataMat(mi, 2) = 0 Then
                    For k = 1 To np
                        i = NNelem(ie, k)
                        If Jfix(i, 4) = 0 Then
                            Jfix(i, 4) = 2
                            Vfix(i, 4) = 0
                        End If
                    Next k
                End If
            Next ie
            For ie = 1 To Nelem
                mi = NumMat(ie)
                If DataMat(mi, 2) <> 0 Then
                    For k = 1 To np
                        i = NNelem(ie, k)
                        Jfix(i, 4) = 0
                    Next k
                End If
            Next ie
        End If

        '節点の境界条件
        If NboundP > 0 Then
            ' Point conditions are written without any check, so they override the φ settings
            ' above; a zero JdirectP becomes −2.
            For i = 1 To NboundP
                mi = NrestP(i)
                For j = 1 To nd
                    kw = JdirectP(i, j)
                    If kw = 0 Then
                        kw = -2
                    Else
                        kw = 2
                    End If
                    Jfix(mi, j) = kw
                    Vfix(mi, j) = VdirectP(i, j)
                Next j
            Next i
        End If

        '面の境界条件
        If NboundS > 0 Then
            ' First pass: faces with at least one fixed component. A node that already holds a
            ' condition keeps it, so point conditions take precedence.
            For i = 1 To NboundS
                kd = 0
                For j = 1 To nd
                    If JdirectS(i, j) > 0 Then
                        kd = 1
                        Exit For
                    End If
                Next j
                If kd > 0 Then
                    ie = NrestS(i, 1)
                    ks = NrestS(i, 2)
                    If KindElem = 0 Then
                        Call SurfaceSet(ie, ks, NNbuf)
                    End If
                    For j = 1 To nsf
                        mi = NNbuf(j)
                        For jn = 1 To nd
                            kw = JdirectS(i, jn)
                            If kw > 0 AndAlso Jfix(mi, jn) = 0 Then
                                Jfix(mi, jn) = 2
                                Vfix(mi, jn) = VdirectS(i, jn)
                            End If
                        Next jn
                    Next j
                End If
            Next i
            ' Second pass: faces with at least one free component mark their still-unset entries
            ' −1. Because it runs after the fixing pass, a node on both kinds of face stays fixed.
            For i = 1 To NboundS
                kd = 0
                For j = 1 To nd
                    If JdirectS(i, j) = 0 Then
                        kd = 1
                        Exit For
                    End If
                Next j
                If kd > 0 Then
                    ie = NrestS(i, 1)
                    ks = NrestS(i, 2)
                    If KindElem = 0 Then
                        Call SurfaceSet(ie, ks, NNbuf)
                    End If
                    For j = 1 To nsf
                        mi = NNbuf(j)
                        For jn = 1 To nd
                            kw = JdirectS(i, jn)
                            If kw = 0 AndAlso Jfix(mi, jn) = 0 Then
                                Jfix(mi, jn) = -1
                                Vfix(mi, jn) = VdirectS(i, jn)
                            End If
                        Next jn
                    Next j
                End If
            Next i
        End If

        '法線磁束の面
        If Nflux > 0 Then
            ' Nodes of flux faces are marked −1 so that the automatic fixing below leaves them
            ' free.
            For i = 1 To Nflux
                ie = KsurfFlux(i, 1)
                ks = KsurfFlux(i, 2)
                If KindElem = 0 Then
                    Call SurfaceSet(ie, ks, NNbuf)
                End If
                For j = 1 To nsf
                    mi = NNbuf(j)
                    For jn = 1 To nd
                        If Jfix(mi, jn) = 0 Then
                            Jfix(mi, jn) = -1
                        End If
                    Next jn
                Next j
            Next i
        End If

        If KindBound = 0 Then
            stra = "境界自動固定の処理  "
            Call TimCal(1, strd)
            stra = stra + strd
            pt.Clear(System.Drawing.Color.White)
            pt.DrawString(stra, fnt, brs, 1, 1)

            ' KSelem is filled by InnerCheck2. Faces named in surface or flux conditions are then
            ' set to −1, so only the faces still at zero are fixed.
            ReDim KdrawElem(Nelem)
            ReDim KSelem(Nelem, 6)
            For ie = 1 To Nelem
                KdrawElem(ie) = 1
            Next ie
            Call InnerCheck2(1, Nelem)
            Application.DoEvents()
            If NboundS > 0 Then
                For i = 1 To NboundS
                    ie = NrestS(i, 1)
                    ks = NrestS(i, 2)
                    KSelem(ie, ks) = -1
                Next i
            End If
            If Nflux > 0 Then
                For i = 1 To Nflux
                    ie = KsurfFlux(i, 1)
                    ks = KsurfFlux(i, 2)
                    KSelem(ie, ks) = -1
                Next i
            End If
            '外表面の自動固定
            For ie = 1 To Nelem
                For i = 1 To ns
                    If KSelem(ie, i) = 0 Then
                        If KindElem = 0 Then
                            Call SurfaceSet(ie, i, NNbuf)
                        End If
                        For j = 1 To nsf
                            mi = NNbuf(j)
                            For jn = 1 To nd
                                kw = Jfix(mi, jn)
                                ' Entries that are free or −1 become fixed at zero; entries of 2
                                ' or −2 are left alone.
                                If kw = 0 Or kw = -1 Then
                                    Jfix(mi, jn) = 1
                                    Vfix(mi, jn) = 0
                                End If
                            Next jn
                        Next j
                    End If
                Next i
            Next ie
        End If

        '縮小マトリックス用の変数番号
        ReDim Lcomp(Nall)
        ' Every slot starts as 1 (unknown), and slots fixed at zero are set to 0. For eddy
        ' currents, condition j clears both slots 2j−1 and 2j of the node.
        For i = 1 To Nall
            Lcomp(i) = 1
        Next i
        For i = 1 To Npoint
            mi = Ndim * (Kcomp(i) - 1)
            For j = 1 To nd
                If Jfix(i, j) > 0 AndAlso Vfix(i, j) = 0 Then
                    If KindField < 3 Then
                        Lcomp(mi + j) = 0
                    Else
                        ks = mi + 2 * j
                        Lcomp(ks - 1) = 0
                        Lcomp(ks) = 0
                    End If
                End If
            Next j
        Next i

        Neff = 0
        ' Renumbers the remaining slots consecutively. Example: five slots with the third fixed at
        ' zero become 1, 2, 0, 3, 4, and Neff = 4.
        For i = 1 To Nall
            If Lcomp(i) > 0 Then
                Neff = Neff + 1
                Lcomp(i) = Neff
            End If
        Next i

        ' ReDim also clears Tf, so the first iteration's loads start from zero.
        ReDim Tf(Neff)
        ReDim TUA(Npoint)
        If KindField = 3 Then
            ReDim Tfbuf(Neff)
        End If
        If NKmax > 1 Then
            ReDim TfOld(Neff)
            ReDim TfOldx(Neff)
        End If
        ' TUvec holds 3 values per node, or 6 (three pairs) for eddy currents.
        If KindField < 3 Then
            i = 3
        Else
            i = 6
        End If
        j = i * Npoint
        ReDim TUvec(j)
        If KindField = 3 Then
            ReDim TUvec2(j)
        End If

        '固定値（非ゼロ）の変数
        NBvar = 0
        ' Nonzero fixed values keep their reduced number. RestCond, RestCondA or MatrixCalcD
        ' impose them on the assembled matrix later.
        For i = 1 To Npoint
            For j = 1 To nd
                If Jfix(i, j) > 0 And Vfix(i, j) <> 0 Then
                    NBvar = NBvar + 1
                End If
            Next j
        Next i
        ReDim KBfix(NBvar)
        ReDim VBfix(NBvar)
        k = 0
        For i = 1 To Npoint
            mi = Ndim * (Kcomp(i) - 1)
            For j = 1 To nd
                If Jfix(i, j) > 0 And Vfix(i, j) <> 0 Then
                    k = k + 1
                    ' For eddy currents the value goes only to the odd slot 2j−1 of the pair.
                    If KindField < 3 Then
                        ks = mi + j
                    Else
                        ks = mi + 2 * j - 1
                    End If
                    KBfix(k) = Lcomp(ks)
                    VBfix(k) = Vfix(i, j)
                End If
            Next j
        Next i
        Call BoundSort()

        pt.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the force on each material with NMdiv &gt; 1. Over every face of its elements that
    ''' borders an element of the environment material KMenv, SurfMagForce2 integrates the stress
    ''' built from the nodal TUvec values with rmyu0 = Rmyu(KMenv, 0). Materials whose total is zero
    ''' are not printed.
    ''' </summary>
    Private Sub MagForce2()
        Dim stra As String
        Dim k, ie, im, j, ks, ns As Integer
        Dim rmyu0 As Single
        Dim fa, fall As Double
        Dim mbuf(6) As Integer
        Dim fbuf(3) As Double

        stra = "＜材料番号、Ｆmx、Ｆmy、Ｆmz、Ｆmall（絶対値）＞"
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊ 磁性体が受ける磁気力 ＊＊")
        SwK.WriteLine(stra)

        If KindElem = 0 Then
            ns = 6
        End If
        rmyu0 = Rmyu(KMenv, 0)

        For im = 1 To Nmat
            If NMdiv(im) > 1 Then
                For j = 1 To 3
                    fbuf(j) = 0
                Next j
                Application.DoEvents()
                k = 0
                For ie = 1 To Nelem
                    If NumMat(ie) = im Then
                        '環境材料と接する面
                        Call OutSurfCheck(ie, mbuf)
                        ' OutSurfCheck has filled mbuf with the material across each face, or 0
                        ' where the face meets no element of another material.
                        For ks = 1 To ns
                            If mbuf(ks) = KMenv Then
                                Call SurfMagForce2(ie, ks, rmyu0, fbuf)
                            End If
                        Next ks
                        If k < 99 Then
                            k = k + 1
                        Else
                            Application.DoEvents()
                            k = 0
                        End If
                    End If
                Next ie
                fa = 0
                For j = 1 To 3
                    fa = fa + fbuf(j) ^ 2
                Next j
                fall = Math.Sqrt(fa)
                If fall > 0 Then
                    stra = Space(6) + Str(im)
                    For j = 1 To 3
                        stra = stra + ",  " + Str(CSng(fbuf(j)))
                    Next j
                    stra = stra + ",  " + Str(CSng(fall))
                    SwK.WriteLine(stra)
                End If
            End If
        Next im
    End Sub

    ''' <summary>
    ''' Solves the eddy-current system in NDmatrix row blocks of NxF rows, used when the full band
    ''' does not fit in memory. Pass nb re-assembles and forward-eliminates blocks 1 to nb, then
    ''' back-substitutes block nb only. Blocks after nb were solved in earlier passes, and their
    ''' values in Tf are moved to the right-hand side. This makes NDmatrix(NDmatrix+1)/2 block
    ''' eliminations in all, for example 6 for 3 blocks, which is ftotal.
    ''' </summary>
    Private Sub MatrixCalcD(ByVal mh As Integer)
        Dim strd, stra As String
        Dim i, ie, i1, i1s, i2, i2s, j, k, kl, kp, kfix, k1, k2, nb, nq, kb, nbase As Integer
        Dim iz1, iz2, iz3, nlast, nrow, kc, kset As Integer
        Dim fcount, ftotal As Single
        Dim vb As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        Application.DoEvents()
        strd = ""
        fcount = 0
        ftotal = NDmatrix * (NDmatrix + 1) / 2
        ' kb is the full band width: 2·mh − 1 columns with the diagonal at mh.
        kb = 2 * mh - 1

        For nb = NDmatrix To 1 Step -1
            '後方代入するブロック
            If nb = NDmatrix Then
                ' Rows past nlast keep the solution from earlier passes; only rows 1 to nlast are
                ' reloaded from Tfbuf.
                nlast = Neff
            Else
                nlast = NxF * nb
            End If
            For i = 1 To nlast
                Tf(i) = Tfbuf(i)
            Next i

            For nq = 1 To nb
                '前方消去する分割ブロック
                nbase = NxF * (nq - 1)
                ' Block 1 assembles from its first row. A later block keeps rows 1 to kb−1 carried
                ' over from the previous block and assembles from row kb. Boundary conditions
                ' start at row mh (i1s) because the rows before it were handled in the previous
                ' block.
                If nq = 1 Then
                    i1 = 1
                    i1s = 1
                Else
                    i1 = kb
                    i1s = mh
                End If
                ' A non-final block assembles kb−1 rows past its own NxF, so the rows it
                ' eliminates into are complete. The final block of the pass stops at nlast.
                If nq < nb Then
                    i2 = NxF + kb - 1
                    i2s = NxF + mh - 1
                Else
                    i2 = nlast - nbase
                    i2s = i2
                End If

                ' The rows past NxF, partly updated by the previous block's elimination, become
                ' this block's first rows.
                If nq > 1 Then
                    '前ブロックの残り行を移動
                    For i = 1 To kb - 1
                        j = NxF + i
                        For k = 1 To kb
                            Tk(i, k) = Tk(j, k)
                        Next k
                    Next i
                End If
                For i = i1 To i2
                    For k = 1 To kb
                        Tk(i, k) = 0
                    Next k
                Next i

                If nq < nb Then
                    nrow = NxF
                Else
                    nrow = i2
                End If
                iz1 = nbase + i1s
                iz2 = nbase + i2s
                ' iz3 limits the rows whose entries for a fixed variable are moved to the
                ' right-hand side: up to mh−1 rows beyond the last conditioned row, and not past
                ' nlast.
                iz3 = iz2 + mh - 1
                If iz3 > nlast Then iz3 = nlast

                Application.DoEvents()
                kc = 0
                For ie = 1 To Nelem
                    stra = "要素" + Str(ie) + "   "
                    Call TimCal(1, strd)
                    stra += strd
                    pt.Clear(System.Drawing.Color.White)
                    pt.DrawString(stra, fnt, brs, 1, 1)
                    Call ElemMatrixC(ie, mh, nbase, i1, i2, kset)
                    If kset > 0 Then
                        Call StoreAD(mh, nbase, i1, i2)
                    End If
                    If kc < 99 Then
                        kc = kc + 1
                    Else
                        Application.DoEvents()
                        kc = 0
                    End If
                Next ie

                '境界条件
                For i = 1 To NBvar
                    kfix = KBfix(i)
                    ' For a fixed variable in this block's range, its row becomes an identity row
                    ' with Tf = vb. Every other row within the band moves its coefficient for that
                    ' column, times vb, to Tf and zeroes it.
                    If iz1 <= kfix And kfix <= iz2 Then
                        vb = VBfix(i)
                        For j = nbase + 1 To iz3
                            kp = j - nbase
                            If j = kfix Then
                                For k = 1 To kb
                                    If k = mh Then
                                        Tk(kp, k) = 1
                                    Else
                                        Tk(kp, k) = 0
                                    End If
                                Next k
                                Tf(j) = vb
                            Else
                                ' k is the band column of variable kfix in row j. Example: mh =
                                ' 40, kfix = 250 and j = 245 give k = 45.
                                k = kfix + mh - j
                                If k > 0 And k <= kb Then
                                    Tf(j) = Tf(j) - Tk(kp, k) * vb
                                    Tk(kp, k) = 0
                                End If
                            End If
                        Next j
                    End If
                Next i

                ' Last block of a non-final pass: the entries coupling its tail rows to later,
                ' already solved rows are moved to the right-hand side using those values in Tf,
                ' then zeroed.
                If nb < NDmatrix And nq = nb Then
                    '後続ブロックの既知解を定数項へ移項
                    For kfix = nrow - mh + 2 To nrow
                        For k = nrow - kfix + 2 To mh
                            kp = nbase + kfix
                            j = kp + k - 1
                            kl = k + mh - 1
                            Tf(kp) = Tf(kp) - Tk(kfix, kl) * Tf(j)
                            Tk(kfix, kl) = 0
                        Next k
                    Next kfix
                End If

                k1 = nbase + 1
                k2 = nbase + nrow
                ' A non-final block updates mh−1 rows past its own NxF during elimination; the
                ' final block updates only its own rows.
                If nq < nb Then
                    iz3 = nrow + mh - 1
                Else
                    iz3 = nrow
                End If
                Call Solver1AD(mh, k1, k2, iz3)
                Application.DoEvents()
                fcount = fcount + 1
                ' The forward eliminations fill the first 80 percent of the progress bar.
                ProgressBar1.Value = 80 * fcount / ftotal
            Next nq

            ' Back-substitution covers only block nb, from its first row to nlast.
            nbase = NxF * (nb - 1)
            k1 = nbase + 1
            k2 = nlast
            Call Solver2AD(mh, k1, k2)
            Application.DoEvents()
        Next nb

        pt.Dispose()
    End Sub

    ''' <summary>
    ''' Checks the band storage against the value FreeMemoryGet reports and allocates Tk. For eddy
    ''' currents it also picks NDmatrix, the number of row blocks, and NxF, the rows per block. On
    ''' failure it shows a message and ends the process.
    ''' </summary>
    Private Sub MemorySet(ByVal mx As Integer)
        Dim kw, nmax As Integer
        Dim fr As Single
        Dim fm As Single = 1000 * FreeMemoryGet()
        Dim fneed As Single

        ' fneed counts 8 bytes per Double. For the static kinds it is Neff·mx entries plus 5
        ' percent; for eddy currents it is the fixed product (mx + 10)·(mx + 100).
        If KindField < 3 Then
            fneed = 8.0 * Neff * mx * 1.05
        Else
            fneed = 8.0 * (mx + 10) * (mx + 100)
        End If

        If fneed > fm Then
            ' Reports the need in tenths of a gigabyte, rounded up: fneed = 2.34e9 gives fr = 23.4
            ' and a reported 2.4.
            fr = fneed / 100000000.0
            fneed = (Int(fr) + 1) / 10
            ' End terminates the whole process at once without returning to the Shown handler.
            MsgBox("バンド幅が大き過ぎるため、配列変数のメモリーが足りません！" + vbCrLf + "バンドマトリックス法で必要な空きメモリー容量は約" + Str(fneed) + "ＧＢです。", , "メモリー不足")
            End
        ElseIf KindField = 3 Then
            'ＦＥＭ行列の分割数
            fr = fm / 8 / (mx + 10) - mx
            ' fr is how many rows of mx + 10 entries fit, less mx, and NDmatrix follows from Neff
            ' / fr. Example: fm = 8e8 and mx = 90 give fr = 999910, and Neff = 3,000,000 then
            ' gives NDmatrix = CInt(4.0003) = 4.
            NDmatrix = CInt(Neff / fr + 1)
        End If

        If NDmatrix = 1 Then
            ' With a single block, Tk holds the whole band for all Neff rows.
            ReDim Tk(Neff, mx)
            Exit Sub
        End If

        kw = 0
        ' NxF is Neff / NDmatrix rounded up, and the last block must still hold at least mx rows.
        ' Example: Neff = 1000 and NDmatrix = 3 give NxF = 334 and a last block of 332 rows, so mx
        ' = 400 is refused.
        NxF = CInt(Int(Neff / NDmatrix))
        If Neff Mod NDmatrix > 0 Then NxF = NxF + 1
        If Neff - NxF * (NDmatrix - 1) < mx Then kw = 1

        If kw = 0 Then
            Try
                ' A block needs its NxF rows plus the mx − 1 rows that MatrixCalcD carries into
                ' the next block.
                ReDim Tk(NxF + mx - 1, mx)
            Catch ex As Exception
                MsgBox("ＦＥＭ行列の分割メモリーがオーバーしました！" + vbCrLf + "自動分割の分割数" + LTrim(Str(NDmatrix)) + "では不足です。", , "メモリーエラー")
                End
            End Try
        Else
            nmax = CInt(Int(Neff / (mx + 1)))
            MsgBox("ＦＥＭ行列分割数が大きすぎます！" + vbCrLf + "自動分割の分割数" + LTrim(Str(NDmatrix)) + "を" + Str(nmax) + "以下にできません。", , "計算条件エラー")
            End
        End If
    End Sub

    ''' <summary>
    ''' For each face of element ie, finds the material on the other side. A match is a face of
    ''' another element, of a different material, whose eight nodes equal ie's face nodes taken in
    ''' reverse cyclic order. mbuf(face) gets that material number, or 0 when no such face exists.
    ''' SurfaceSet writes each face of ie into the shared KsurfPoint array, replacing its previous
    ''' contents.
    ''' </summary>
    Private Sub OutSurfCheck(ByVal ie As Integer, ByRef mbuf() As Integer)
        Dim i, ib, ic, je, ns, ks, jk, j, jb, np, k0 As Integer
        Dim kbuf(8) As Integer

        If KindElem = 0 Then
            ns = 6
            np = 8
        End If

        For i = 1 To ns
            mbuf(i) = 0
            If KindElem = 0 Then
                Call SurfaceSet(ie, i, KsurfPoint)
            End If
            k0 = KsurfPoint(1)
            ib = 0
            For je = 1 To Nelem
                ' Elements of the same material are skipped, so only faces on a border between
                ' materials get a nonzero entry.
                If je <> ie And NumMat(ie) <> NumMat(je) Then
                    For ks = 1 To 6
                        Call SurfaceSet(je, ks, kbuf)
                        ic = 0
                        For jk = 1 To np
                            ' Starting where the first node matches, stepping backward through
                            ' kbuf must reproduce the rest of the face. Example: face (a, b, c,
                            ' ..., h) matches (a, h, g, ..., b).
                            If k0 = kbuf(jk) Then
                                '逆回りで一致する面か確認
                                jb = jk
                                For j = 2 To np
                                    jb = jb - 1
                                    If jb < 1 Then jb = np
                                    If KsurfPoint(j) <> kbuf(jb) Then
                                        ic = 1
                                        Exit For
                                    End If
                                Next j
                                If ic <> 0 Then Exit For
                                ib = 1
                                Exit For
                            End If
                        Next jk
                        If ib > 0 Then
                            mbuf(i) = NumMat(je)
                            Exit For
                        End If
                    Next ks
                End If
                If ib > 0 Then Exit For
            Next je
        Next i
    End Sub

    ''' <summary>
    ''' Adds each point charge QelecP to the right-hand side entry of the first variable of its
    ''' node.
    ''' </summary>
    Private Sub QelecSet()
        Dim i, mi, kd As Integer

        For i = 1 To NelecP
            mi = KelecP(i)
            kd = Ndim * (Kcomp(mi) - 1) + 1
            Tf(Lcomp(kd)) = Tf(Lcomp(kd)) + QelecP(i)
        Next i
    End Sub

    ''' <summary>
    ''' Adds volume sources to the right-hand side: for each element, each nonzero source value from
    ''' DataMat times the integral of each node's shape function. The DataMat columns and target
    ''' slots depend on KindField and KindJdef. For KindField 2, magnetized materials are skipped
    ''' here and handled by the second part, which adds the integral of M × grad N_i.
    ''' </summary>
    Private Sub QintSet()
        Dim i, j, ie, jc, jx, jy, jz, kw, k, ms, np, kd, j1, j2, kv, mi As Integer
        Dim det, do1, qv, w1, w2, w3, gq As Double
        Dim vbuf(3) As Double

        If KindElem = 0 Then '６面体要素の場合
            np = 20
        End If

        For ie = 1 To Nelem
            ms = NumMat(ie)
            kw = 0
            ' kw = 1 skips KindField 2 materials with KindJdef > 1; the second part below handles
            ' those through Kmag.
            If KindField = 2 AndAlso KindJdef(ms) > 1 Then kw = 1
            If kw = 0 Then
                Select Case KindField
                    ' Column choice: KindField 0 uses DataMat(,2). KindField 2 uses columns 1 to 3
                    ' as x, y, z for KindJdef 0, or column 2 as a magnitude along a face direction
                    ' (kv = 1). KindField 3 uses columns 3 to 5, or column 4 in the same way.
                    Case 0
                        j1 = 2
                        j2 = 2
                        kv = 0
                    Case 2
                        If KindJdef(ms) = 0 Then
                            j1 = 1
                            j2 = 3
                            kv = 0
                        Else
                            j1 = 2
                            j2 = 2
                            kv = 1
                        End If
                    Case 3
                        If KindJdef(ms) = 0 Then
                            j1 = 3
                            j2 = 5
                            kv = 0
                        Else
                            j1 = 4
                            j2 = 4
                            kv = 1
                        End If
                End Select

                For jc = j1 To j2
                    qv = DataMat(ms, jc)
                    If qv <> 0 Then
                        For j = 1 To np
                            mi = NNelem(ie, j)
                            XE(j) = Xdata(mi)
                            YE(j) = Ydata(mi)
                            ZE(j) = Zdata(mi)
                            Qq(j) = 0
                        Next j
                        If KindElem = 0 Then
                            k = 0
                            For jx = 1 To Ngaus
                                w1 = PosGaus(jx)
                                For jy = 1 To Ngaus
                                    w2 = PosGaus(jy)
                                    For jz = 1 To Ngaus
                                        w3 = PosGaus(jz)
                                        k = k + 1 '積分点番号
                                        Call ShapeFunc(1, w1, w2, w3)
                                        Call JacobElem(ie, 0, k, det)
                                        do1 = det * WeightG(jx) * WeightG(jy) * WeightG(jz)
                                        For i = 1 To 20
                                            Qq(i) = Qq(i) + qv * Shape(i) * do1
                                        Next i
                                    Next jz
                                Next jy
                            Next jx
                        End If
                        If kv = 0 Then
                            For j = 1 To np
                                mi = NNelem(ie, j)
                                Select Case KindField
                                    Case 0 : kd = Kcomp(mi)
                                    Case 2 : kd = Ndim * (Kcomp(mi) - 1) + jc
                                    ' For eddy currents, jc = 3, 4, 5 maps to 2jc − 5 = 1, 3, 5,
                                    ' the odd slots of the x, y and z pairs.
                                    Case 3 : kd = Ndim * (Kcomp(mi) - 1) + 2 * jc - 5
                                End Select
                                Tf(Lcomp(kd)) = Tf(Lcomp(kd)) + Qq(j)
                            Next j
                        Else
                            '面指定の電流方向
                            j = DataMat(ms, j1 - 1)
                            ' The face number for the direction is the column just before the
                            ' magnitude: column 1 for KindField 2 and column 3 for KindField 3.
                            Call Surf2Vector(ie, j, vbuf)
                            For j = 1 To np
                                mi = NNelem(ie, j)
                                mi = Ndim * (Kcomp(mi) - 1)
                                For i = 1 To 3
                                    Select Case KindField
                                        Case 2 : kd = mi + i
                                        ' Eddy-current loads again go to the odd slots only.
                                        Case 3 : kd = mi + 2 * i - 1
                                    End Select
                                    Tf(Lcomp(kd)) = Tf(Lcomp(kd)) + Qq(j) * vbuf(i)
                                Next i
                            Next j
                        End If
                    End If
                Next jc
            End If
        Next ie

        If KindField = 2 Then
            '磁化による等価電流
            Dim jv(3) As Double
            For ie = 1 To Nelem
                ms = NumMat(ie)
                If Kmag(ms) > 0 Then
                    If KindJdef(ms) = 2 Then
                        For jc = 1 To 3
                            ' The magnetization vector is DataMat(,1..3) for KindJdef 2; otherwise
                            ' it is DataMat(,2) times the direction of face DataMat(,1).
                            jv(jc) = DataMat(ms, jc)
                        Next jc
                    Else
                        j = DataMat(ms, 1)
                        gq = DataMat(ms, 2)
                        Call Surf2Vector(ie, j, vbuf)
                        For jc = 1 To 3
                            jv(jc) = gq * vbuf(jc)
                        Next jc
                    End If
                    For j = 1 To np
                        mi = NNelem(ie, j)
                        XE(j) = Xdata(mi)
                        YE(j) = Ydata(mi)
                        ZE(j) = Zdata(mi)
                    Next j
                    For jc = 1 To 3
                        For j = 1 To np
                            mi = NNelem(ie, j)
                            XE(j) = Xdata(mi)
                            YE(j) = Ydata(mi)
                            ZE(j) = Zdata(mi)
                            Qq(j) = 0
                        Next j
                        If KindElem = 0 Then
                            k = 0
                            For jx = 1 To Ngaus
                                w1 = PosGaus(jx)
                                For jy = 1 To Ngaus
                                    w2 = PosGaus(jy)
                                    For jz = 1 To Ngaus
                                        w3 = PosGaus(jz)
                                        k = k + 1 '積分点番号
                                        Call ShapeFunc(1, w1, w2, w3)
                                        Call JacobElem(ie, 0, k, det)
                                        do1 = det * WeightG(jx) * WeightG(jy) * WeightG(jz)
                                        For i = 1 To 20
                                            Select Case jc
                                                ' gq is component jc of M × grad N_i; for jc = 1 it
                                                ' is My·∂N/∂z − Mz·∂N/∂y.
                                                Case 1 : gq = -Dy(i) * jv(3) + Dz(i) * jv(2)
                                                Case 2 : gq = -Dz(i) * jv(1) + Dx(i) * jv(3)
                                                Case 3 : gq = -Dx(i) * jv(2) + Dy(i) * jv(1)
                                            End Select
                                            Qq(i) = Qq(i) + gq * do1
                                        Next i
                                    Next jz
                                Next jy
                            Next jx
                        End If
                        For j = 1 To np
                            mi = NNelem(ie, j)
                            kd = Ndim * (Kcomp(mi) - 1) + jc
                            Tf(Lcomp(kd)) = Tf(Lcomp(kd)) + Qq(j)
                        Next j
                    Next jc
                End If
            Next ie
        End If
    End Sub

    ''' <summary>
    ''' Shows the estimated time left in PictureBox1: the elapsed value b1 scaled by the ratio of
    ''' remaining work to finished work. A negative b1 has 86400 added first. Example: b1 = 120,
    ''' crate = 0.4 and rmesh = 0.6 give 180.
    ''' </summary>
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)
        Dim pt As System.Drawing.Graphics = PictureBox1.CreateGraphics
        Dim stra As String
        Dim strd As String = ""

        If b1 < 0 Then b1 = b1 + 86400
        '残り時間の推定
        Dim tq As Single = b1 * rmesh / crate
        Call TimConv(strd, tq)
        stra = "残り " + strd
        pt.Clear(System.Drawing.Color.White)
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        pt.DrawString(stra, fnt, System.Drawing.Brushes.Black, 1, 1)
        fnt.Dispose()
        pt.Dispose()
    End Sub

    ''' <summary>
    ''' Creates SwK on the path Fy and writes the header: the title, the input file name Fm and the
    ''' analysis kind. For the magnetostatic kinds it also writes the iteration limit and tolerance
    ''' (only when NKmax &gt; 1) and the environment material (only when KMenv &gt; 0).
    ''' </summary>
    Private Sub ResFile1U()
        Dim stra As String
        Dim strb As String = ""

        SwK = New IO.StreamWriter(Fy)
        SwK.WriteLine("＜＜３次元電磁界解析の計算結果＞＞")
        SwK.WriteLine(Title)
        stra = "［入力データファイル］," + Fm
        SwK.WriteLine(stra)
        Select Case KindField
            Case 0
                strb = "静電界"
            Case 1
                strb = "静磁界（電流なし）"
            Case 2
                strb = "静磁界（電流有り）"
            Case 3
                strb = "準定常電磁界（渦電流）"
        End Select
        stra = "［解析種類］" + strb
        SwK.WriteLine(stra)
        If KindField = 1 Or KindField = 2 Then
            If NKmax > 1 Then
                stra = "最大繰返し計算回数," + Str(NKmax)
                SwK.WriteLine(stra)
                stra = "収束基準誤差率," + Str(EpsCalc)
                SwK.WriteLine(stra)
            End If
            If KMenv > 0 Then
                stra = "環境材料番号," + Str(KMenv)
                SwK.WriteLine(stra)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes Neff, the stored band width and their product. For eddy currents mb is the full width
    ''' passed in from the Shown handler.
    ''' </summary>
    Private Sub ResFile2(ByVal mb As Integer)
        Dim stra As String

        ' The block count is written only for a split eddy-current solve.
        If KindField = 3 And NDmatrix > 1 Then
            stra = "ＦＥＭ行列分割数," + Str(NDmatrix)
            SwK.WriteLine(stra)
        End If
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊＊ 計算結果（バンドマトリックス法） ＊＊＊")
        ' nt is the number of band entries stored, Neff times the width; for example 5000 × 79 =
        ' 395000.
        Dim nt As Integer = Neff * mb
        If KindField < 3 Then
            stra = "計算マトリックスの変数個数、ハーフバンド幅、保存インデックス数"
        Else
            stra = "計算マトリックスの変数個数、フルバンド幅、保存インデックス数"
        End If
        SwK.WriteLine(stra)
        stra = "   " + Str(Neff) + ",   " + Str(mb) + ",   " + Str(nt)
        SwK.WriteLine(stra)
        SwK.WriteLine("-----------------------------------------------")
    End Sub

    ''' <summary>
    ''' Writes the nodal results in original node order, reading each node's data at its Kcomp slot,
    ''' and records the largest value of each column in VarMax, with its node in KVarMax. It needs
    ''' Tf solved and TUvec filled by VectorCalc, and it must come before ResFile4, which overwrites
    ''' part of TUvec.
    ''' </summary>
    Private Sub ResFile3(ByVal iter As Integer)
        Dim stra As String
        Dim i, j, jx, kd, k2 As Integer
        Dim sa, va, vr, vi, vs As Single
        Dim vbuf(5) As Single

        If iter > 1 Then
            stra = "繰返し計算回数," + Str(iter)
            SwK.WriteLine(stra)
        End If
        SwK.WriteLine("＊＊ 節点の計算出力 ＊＊")

        Select Case KindField
            Case 2
                stra = "＜節点番号、Ａx、Ａy、Ａz、全Ａ＞"
                SwK.WriteLine("出力１")
                SwK.WriteLine(stra)
                For i = 1 To Npoint
                    stra = Str(i)
                    kd = 3 * (Kcomp(i) - 1)
                    sa = 0
                    For jx = 1 To 3
                        va = Tf(Lcomp(kd + jx))
                        vbuf(jx) = va
                        stra = stra + ",  " + Str(va)
                        sa = sa + va * va
                    Next jx
                    vbuf(4) = Math.Sqrt(sa)
                    stra = stra + ",  " + Str(vbuf(4))
                    SwK.WriteLine(stra)
                    For j = 1 To 4
                        ' Maxima compare absolute values but store the signed value, so −5 beats 3
                        ' and is kept as −5.
                        If Math.Abs(vbuf(j)) > Math.Abs(VarMax(j)) Then
                            VarMax(j) = vbuf(j)
                            KVarMax(j) = i
                        End If
                    Next j
                Next i

                stra = "＜節点番号、磁束密度Ｂx、磁束密度Ｂy、"
                stra += "磁束密度Ｂz、全磁束密度＞"
                SwK.WriteLine("-----------------------------------------------")
                SwK.WriteLine("出力２")
                SwK.WriteLine(stra)
                For i = 1 To Npoint
                    stra = Str(i)
                    kd = 3 * (Kcomp(i) - 1)
                    sa = 0
                    For jx = 1 To 3
                        va = TUvec(kd + jx)
                        vbuf(jx) = va
                        stra = stra + ",  " + Str(va)
                        sa = sa + va * va
                    Next jx
                    vbuf(4) = Math.Sqrt(sa)
                    stra = stra + ",  " + Str(vbuf(4))
                    SwK.WriteLine(stra)
                    For j = 5 To 8
                        If Math.Abs(vbuf(j - 4)) > Math.Abs(VarMax(j)) Then
                            VarMax(j) = vbuf(j - 4)
                            KVarMax(j) = i
                        End If
                    Next j
                Next i

            Case 3
                stra = "＜節点番号、Ａx絶対値、Ａy絶対値、Ａz絶対値、全Ａ、"
                stra += "電位絶対値＞"
                SwK.WriteLine("出力１")
                SwK.WriteLine(stra)
                For i = 1 To Npoint
                    stra = Str(i)
                    ' Eddy currents have eight Tf slots per node, and each printed value is the
                    ' modulus of a pair: (3, 4) prints 5. φ's pair is slots 7 and 8.
                    kd = 8 * (Kcomp(i) - 1)
                    sa = 0
                    For jx = 1 To 3
                        k2 = 2 * jx
                        vr = Tf(Lcomp(kd + k2 - 1))
                        vi = Tf(Lcomp(kd + k2))
                        vs = vr * vr + vi * vi
                        va = Math.Sqrt(vs)
                        vbuf(jx) = va
                        stra = stra + ",  " + Str(va)
                        sa = sa + vs
                    Next jx
                    vbuf(4) = Math.Sqrt(sa)
                    stra = stra + ",  " + Str(vbuf(4))
                    vr = Tf(Lcomp(kd + 7))
                    vi = Tf(Lcomp(kd + 8))
                    vs = vr * vr + vi * vi
                    vbuf(5) = Math.Sqrt(vs)
                    stra = stra + ",  " + Str(vbuf(5))
                    SwK.WriteLine(stra)
                    For j = 1 To 5
                        ' Moduli are never negative, so the comparison needs no Abs.
                        If vbuf(j) > VarMax(j) Then
                            VarMax(j) = vbuf(j)
                            KVarMax(j) = i
                        End If
                    Next j
                Next i

                stra = "＜節点番号、Ｂx絶対値、Ｂy絶対値、Ｂz絶対値、全磁束密度＞"
                SwK.WriteLine("-----------------------------------------------")
                SwK.WriteLine("出力２")
                SwK.WriteLine(stra)
                For i = 1 To Npoint
                    stra = Str(i)
                    ' TUvec has six slots per node here: three pairs.
                    kd = 6 * (Kcomp(i) - 1)
                    sa = 0
                    For jx = 1 To 3
                        k2 = 2 * jx
                        vr = TUvec(kd + k2 - 1)
                        vi = TUvec(kd + k2)
                        vs = vr * vr + vi * vi
                        va = Math.Sqrt(vs)
                        vbuf(jx) = va
                        stra = stra + ",  " + Str(va)
                        sa = sa + vs
                    Next jx
                    vbuf(4) = Math.Sqrt(sa)
                    stra = stra + ",  " + Str(vbuf(4))
                    SwK.WriteLine(stra)
                    For j = 6 To 9
                        If vbuf(j - 5) > VarMax(j) Then
                            VarMax(j) = vbuf(j - 5)
                            KVarMax(j) = i
                        End If
                    Next j
                Next i
                SwK.WriteLine("-----------------------------------------------")

            Case Else
                If KindField = 0 Then
                    stra = "＜節点番号、電位、電束密度Ｄx、電束密度Ｄy、"
                    stra += "電束密度Ｄz、全電束密度＞"
                Else
                    stra = "＜節点番号、磁位、磁束密度Ｂx、磁束密度Ｂy、"
                    stra += "磁束密度Ｂz、全磁束密度＞"
                End If
                SwK.WriteLine(stra)
                For i = 1 To Npoint
                    stra = Str(i)
                    ' Scalar kinds: one Tf variable per node, followed by the three TUvec
                    ' components.
                    kd = Kcomp(i)
                    vbuf(1) = Tf(Lcomp(kd))
                    stra = stra + ",  " + Str(vbuf(1))
                    kd = 3 * (kd - 1)
                    sa = 0
                    For jx = 1 To 3
                        va = TUvec(kd + jx)
                        vbuf(jx + 1) = va
                        stra = stra + ",  " + Str(va)
                        sa = sa + va * va
                    Next jx
                    vbuf(5) = Math.Sqrt(sa)
                    stra = stra + ",  " + Str(vbuf(5))
                    SwK.WriteLine(stra)
                    For j = 1 To 5
                        If Math.Abs(vbuf(j)) > Math.Abs(VarMax(j)) Then
                            VarMax(j) = vbuf(j)
                            KVarMax(j) = i
                        End If
                    Next j
                Next i
        End Select
    End Sub

    ''' <summary>
    ''' Writes the current density moduli per node from TUvec2 and tracks their maxima in slots 10
    ''' to 13. It runs after ResFile3, which prints the TUvec values that this routine overwrites.
    ''' </summary>
    Private Sub ResFile4()
        Dim stra As String
        Dim i, j, jx, kd, k2 As Integer
        Dim sa, vr, vi, vs, va As Single
        Dim vbuf(4) As Single

        stra = "＜節点番号、渦Ｊx絶対値、渦Ｊy絶対値、渦Ｊz絶対値、全渦電流密度＞"
        SwK.WriteLine("出力３")
        SwK.WriteLine(stra)
        For i = 1 To Npoint
            stra = Str(i)
            kd = 6 * (Kcomp(i) - 1)
            sa = 0
            For jx = 1 To 3
                k2 = 2 * jx
                vr = TUvec2(kd + k2 - 1)
                vi = TUvec2(kd + k2)
                vs = vr * vr + vi * vi
                va = Math.Sqrt(vs)
                vbuf(jx) = va
                stra = stra + ",  " + Str(va)
                sa = sa + vs
            Next jx
            vr = Math.Sqrt(sa)
            '全渦電流密度を保存
            TUvec(Kcomp(i)) = vr
            ' Slot Kcomp(i) lies within the first Npoint entries of TUvec, so the B pairs stored
            ' there are replaced.
            vbuf(4) = vr
            stra = stra + ",  " + Str(vbuf(4))
            SwK.WriteLine(stra)
            For j = 10 To 13
                If vbuf(j - 9) > VarMax(j) Then
                    VarMax(j) = vbuf(j - 9)
                    KVarMax(j) = i
                End If
            Next j
        Next i
        SwK.WriteLine("-----------------------------------------------")
    End Sub

    ''' <summary>
    ''' Writes the eddy loss of each material with DataMat(,2) &gt; 0. Then, when some material has
    ''' DataMat(,2) = 0, it writes an impedance line for each such material with KindJdef &gt; 0 and
    ''' DataMat(,4) ≠ 0, using the values Impedance left.
    ''' </summary>
    Private Sub ResFile5()
        Dim r1, r2 As Single
        ' 57.295773 is the number of degrees in a radian, used to convert the CompAngle result.
        Dim ar1 As Single = 57.295773
        Dim im As Single
        Dim j, ka As Integer
        Dim strb, stra As String
        Dim dumz As Single

        strb = "＜材料番号、 渦電力＞"
        SwK.WriteLine("＊＊ 材料別の渦電力 ＊＊")
        SwK.WriteLine(strb)
        For j = 1 To Nmat
            If DataMat(j, 2) > 0 Then
                stra = Str(j)
                r1 = WEddy(j)
                stra = stra + ",  " + Str(r1)
                SwK.WriteLine(stra)
            End If
        Next j

        ' ka stays 0 when every material has a nonzero DataMat(,2), and then the impedance section
        ' is skipped.
        For j = 1 To Nmat
            If DataMat(j, 2) = 0 Then
                ka = 1
                Exit For
            End If
        Next j

        If ka > 0 Then
            strb = "＜材料番号、断面積、負荷電流、誘起電圧、インピーダンス、複素角＞"
            SwK.WriteLine("＊＊ インピーダンス ＊＊")
            SwK.WriteLine(strb)
            For j = 1 To Nmat
                If DataMat(j, 2) = 0 Then
                    If KindJdef(j) > 0 And DataMat(j, 4) <> 0 Then
                        stra = Str(j)
                        r1 = Area(j)
                        stra = stra + ",  " + Str(r1)
                        r1 = RIe(j)
                        stra = stra + ",  " + Str(r1)
                        r1 = RImp(j)
                        r2 = RImpb(j)
                        ' Example: RImp = 3, RImpb = 4 and RIe = 2 give an induced value of 5 and
                        ' an impedance of 2.5.
                        dumz = Math.Sqrt(r1 * r1 + r2 * r2)
                        stra = stra + ",  " + Str(dumz)
                        r1 = RImp(j) / RIe(j)
                        r2 = RImpb(j) / RIe(j)
                        dumz = Math.Sqrt(r1 * r1 + r2 * r2)
                        stra = stra + ",  " + Str(dumz)
                        Call CompAngle(r1, r2, im)
                        dumz = ar1 * im
                        stra = stra + ",  " + Str(dumz)
                        SwK.WriteLine(stra)
                    End If
                End If
            Next j
        End If

    End Sub

    ''' <summary>
    ''' Writes the maximum table from VarMax and KVarMax, with a label for each column of the
    ''' current KindField. It copies the same lines into CalcRes, joined with Cr, for the final
    ''' message.
    ''' </summary>
    Private Sub ResFile6()
        Dim stra, strc As String
        Dim strz(13) As String
        Dim i As Integer, kb As Integer

        strc = "-------------------------------------------------------"
        stra = "注）絶対値の最大。"
        SwK.WriteLine(strc)
        SwK.WriteLine("＜最大値データ＞")
        SwK.WriteLine(stra)

        CalcRes = "＜最大値データ＞" + Cr + stra
        stra = "変数項目、      最大値、            節点番号"
        SwK.WriteLine(stra)
        CalcRes = CalcRes + Cr + stra
        Select Case KindField
            Case 0
                strz(1) = "電位"
                strz(2) = "電束密度Ｄx"
                strz(3) = "電束密度Ｄy"
                strz(4) = "電束密度Ｄz"
                strz(5) = "全電束密度"
                kb = 5
            Case 1
                strz(1) = "磁位"
                strz(2) = "磁束密度Ｂx"
                strz(3) = "磁束密度Ｂy"
                strz(4) = "磁束密度Ｂz"
                strz(5) = "全磁束密度"
                kb = 5
            Case 2
                strz(1) = "Ａx"
                strz(2) = "Ａy"
                strz(3) = "Ａz"
                strz(4) = "全Ａ"
                strz(5) = "磁束密度Ｂx"
                strz(6) = "磁束密度Ｂy"
                strz(7) = "磁束密度Ｂz"
                strz(8) = "全磁束密度"
                kb = 8
            Case 3
                strz(1) = "Ａx絶対値"
                strz(2) = "Ａy絶対値"
                strz(3) = "Ａz絶対値"
                strz(4) = "全Ａ"
                strz(5) = "電位絶対値"
                strz(6) = "磁束密度Ｂx"
                strz(7) = "磁束密度Ｂy"
                strz(8) = "磁束密度Ｂz"
                strz(9) = "全磁束密度"
                strz(10) = "Ｊx絶対値"
                strz(11) = "Ｊy絶対値"
                strz(12) = "Ｊz絶対値"
                strz(13) = "全渦電流密度"
                kb = 13
        End Select

        For i = 1 To kb
            stra = strz(i) + ",  "
            ' Pads the line to 14 characters before the value and to 34 before the node number, so
            ' the columns line up.
            stra = stra + Space(14 - Len(stra)) + Str(VarMax(i))
            stra = stra + ",  "
            stra = stra + Space(34 - Len(stra)) + Str(KVarMax(i))
            SwK.WriteLine(stra)
            CalcRes = CalcRes + Cr + stra
        Next i
    End Sub

    ''' <summary>
    ''' Imposes Tf(k) = ub on the symmetric upper band. Column k appears in the rows above k at
    ''' Tk(j, k − j + 1) and in row k itself to the right of the diagonal. Each such coefficient
    ''' times ub is moved to the right-hand side of its row and then zeroed, which keeps the matrix
    ''' symmetric, and row k becomes a unit diagonal. Example: mb = 5 and k = 10 clear Tk(6..9,
    ''' 5..2) and Tk(10, 2..5).
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        Dim j, k1, k2, kc As Integer

        If k > 1 Then
            k1 = k - mb + 1
            If k1 < 1 Then k1 = 1
            For j = k1 To k - 1
                kc = k - j + 1
                ' When ub = 0, only the zeroing is needed.
                If ub = 0 Then
                    Tk(j, kc) = 0
                Else
                    Tf(j) = Tf(j) - Tk(j, kc) * ub
                    Tk(j, kc) = 0
                End If
            Next j
        End If

        If k < Neff Then
            k2 = mb
            If k + mb - 1 > Neff Then
                k2 = Neff - k + 1
            End If
            For kc = 2 To k2
                j = k + kc - 1
                If ub = 0 Then
                    Tk(k, kc) = 0
                Else
                    ' By symmetry, row j's entry for column k equals Tk(k, kc), so that value is
                    ' used for row j's right-hand side.
                    Tf(j) = Tf(j) - Tk(k, kc) * ub
                    Tk(k, kc) = 0
                End If
            Next kc
        End If

        Tk(k, 1) = 1
        Tf(k) = ub

    End Sub

    ''' <summary>
    ''' Full-band version of RestCond. Column k's entries in the rows up to mh−1 above and below are
    ''' moved to the right-hand side times ub and zeroed, row k is cleared, and its diagonal Tk(k,
    ''' mh) is set to 1 with Tf(k) = ub. Example: mh = 4 and k = 10: row 8 holds column 10 at kc =
    ''' 6, and row 10 holds column 8 at kb = 2.
    ''' </summary>
    Private Sub RestCondA(ByVal k As Integer, ByVal mh As Integer, ByVal ub As Double)
        Dim i, i1, k1, k2, kb, kc As Integer

        If k > 1 Then
            k1 = k - mh + 1
            If k1 < 1 Then k1 = 1
            For i = k1 To k - 1
                kc = k - i + mh
                kb = mh - k + i
                If ub <> 0 Then
                    Tf(i) = Tf(i) - Tk(i, kc) * ub
                End If
                Tk(i, kc) = 0
                Tk(k, kb) = 0
            Next i
        End If

        If k < Neff Then
            k2 = mh
            If k + mh - 1 > Neff Then
                k2 = Neff - k + 1
            End If
            For kc = 2 To k2
                i = k + kc - 1
                i1 = mh + kc - 1
                kb = mh - kc + 1
                If ub <> 0 Then
                    Tf(i) = Tf(i) - Tk(i, kb) * ub
                End If
                Tk(k, i1) = 0
                Tk(i, kb) = 0
            Next kc
        End If

        Tk(k, mh) = 1
        Tf(k) = ub
    End Sub

    ''' <summary>
    ''' Forward elimination on the symmetric band without pivoting, so each diagonal Tk(j,1) must be
    ''' nonzero when it is reached. Tk rows keep their unscaled values while Tf(j) is divided by the
    ''' diagonal; Solver2 matches this by dividing its sum by Tk(kx,1). The last row is left for
    ''' the Shown handler to divide.
    ''' </summary>
    Private Sub Solver1(ByVal mb As Integer, ByVal nx As Integer)
        Dim strd, stra As String
        Dim ky, j, jj, jx, kc, kr, kx As Integer
        Dim kxx As Integer
        Dim fw, Fvalue1, Fvalue, st1, cyc2, ela, tx As Single
        Dim c As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        strd = ""
        st1 = 0.8
        ' fw is a tenth of the rows, so the status text and progress bar are refreshed about ten
        ' times.
        fw = nx / 10 - 0.001
        cyc2 = fw
        kxx = 0
        tx = TimeLap(Timst, Now)
        Application.DoEvents()
        ky = 0

        For j = 1 To nx - 1
            jj = mb
            ' jj is the part of the band width that still lies inside the matrix near its end.
            If j + mb - 1 > nx Then jj = nx - j + 1
            c = Tk(j, 1)
            For kc = 2 To jj
                ' Ua is the pivot row divided by its diagonal; the row in Tk itself keeps its
                ' unscaled values.
                Ua(kc) = Tk(j, kc) / c
            Next kc
            Tf(j) = Tf(j) / c
            ' For each row kr = j + kc − 1 below in the band, its entry in column j equals Tk(j,
            ' kc) by symmetry, so row kr loses c times the scaled pivot row. Only columns from kr
            ' on are kept, and column kx maps to Tk(kr, kx − kc + 1). Example: j = 1 and kc = 3
            ' update Tk(3, 1) from kx = 3 and Tk(3, 2) from kx = 4.
            For kc = 2 To jj
                c = Tk(j, kc)
                If c <> 0 Then
                    kr = kc + j - 1
                    For kx = kc To jj
                        If Ua(kx) <> 0 Then
                            jx = kx - kc + 1
                            Tk(kr, jx) = Tk(kr, jx) - c * Ua(kx)
                        End If
                    Next kx
                    Tf(kr) = Tf(kr) - c * Tf(j)
                End If
            Next kc

            cyc2 = cyc2 - 1
            If cyc2 <= 0 Then
                stra = "ｿﾙﾊﾞｰ1  k=" + Str(j) + "  "
                Call TimCal(1, strd)
                stra = stra + strd
                pt.Clear(System.Drawing.Color.White)
                pt.DrawString(stra, fnt, brs, 1, 1)

                ' The progress bar and time estimate move here only for a single pass, and st1
                ' drops by 0.06 at each refresh. After the first refresh st1 = 0.74 and the bar
                ' shows 26.
                If NKmax = 1 Then
                    st1 = st1 - 0.06
                    Fvalue1 = 1.0 - st1
                    Fvalue = st1 * Fw1 + Fvalue1 * Fw2
                    ProgressBar1.Value = 100 * Fvalue / Fw2
                    ' The time estimate is shown only from the second refresh to the ninth.
                    If kxx > 0 And kxx < 9 Then
                        ela = TimeLap(Timst, Now)
                        ela = ela - tx
                        Call ReqTime(Fvalue1 - 0.23, st1, ela)
                    End If
                End If

                kxx = kxx + 1
                cyc2 = fw
            End If

            If ky < 999 Then
                ky = ky + 1
            Else
                Application.DoEvents()
                ky = 0
            End If
        Next j

        pt.Dispose()
    End Sub

    ''' <summary>
    ''' Forward elimination on the full band without row exchanges; a zero diagonal stops the
    ''' program. Row i right of the diagonal is divided by the diagonal, and so is Tf(i). Tk(i, mb)
    ''' itself is not scaled, and for the last row the Shown handler divides by it.
    ''' </summary>
    Public Sub Solver1A(ByVal mb As Integer, ByVal nx As Integer)
        Dim strd, stra As String
        Dim i, ir, jr, kr, k, kd, kk, ky As Integer
        Dim kxx As Integer
        Dim fw, Fvalue1, Fvalue, st1, cyc2, ela, tx As Single
        Dim c1, c2 As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        strd = ""
        st1 = 0.8
        fw = nx / 10 - 0.001
        cyc2 = fw
        kxx = 0
        tx = TimeLap(Timst, Now)
        Application.DoEvents()
        ky = 0

        For i = 1 To nx - 1
            kd = mb
            If i + mb - 1 > nx Then kd = nx - i + 1
            '対角項
            c1 = Tk(i, mb)
            If c1 = 0 Then
                stra = "ソルバーの変数No." + LTrim(Str(i)) + "でピボットエラー！"
                stra = stra + vbCrLf + "計算を中止します。"
                MsgBox(stra, , "計算エラー")
                End
            Else
                For k = 2 To kd
                    kr = mb + k - 1
                    Tk(i, kr) = Tk(i, kr) / c1
                Next k
            End If
            Tf(i) = Tf(i) / c1
            ' For each row jr below within the band, c2 is its entry in column i, at band column
            ' mb − k + 1. Row jr loses c2 times the scaled pivot row, with column kk of row i
            ' landing at band column kk − k + mb of row jr. Example: mb = 5 and k = 2: row i + 1
            ' reads column i from Tk(i+1, 4).
            For k = 2 To kd
                jr = k + i - 1
                kr = mb - k + 1
                c2 = Tk(jr, kr) ' 計算係数
                If c2 <> 0 Then
                    For kk = 2 To kd
                        ir = kk - k + mb
                        kr = mb + kk - 1
                        Tk(jr, ir) = Tk(jr, ir) - c2 * Tk(i, kr)
                    Next kk
                    Tf(jr) = Tf(jr) - c2 * Tf(i)
                End If
            Next k

            cyc2 = cyc2 - 1
            If cyc2 <= 0 Then
                stra = "ｿﾙﾊﾞｰ1A  k=" + Str(i) + "  "
                Call TimCal(1, strd)
                stra = stra + strd
                pt.Clear(System.Drawing.Color.White)
                pt.DrawString(stra, fnt, brs, 1, 1)

                If NKmax = 1 Then
                    st1 = st1 - 0.06
                    Fvalue1 = 1.0 - st1
                    Fvalue = st1 * Fw1 + Fvalue1 * Fw2
                    ProgressBar1.Value = 100 * Fvalue / Fw2
                    If kxx > 0 And kxx < 9 Then
                        ela = TimeLap(Timst, Now)
                        ela = ela - tx
                        Call ReqTime(Fvalue1 - 0.23, st1, ela)
                    End If
                End If

                kxx = kxx + 1
                cyc2 = fw
            End If

            If ky < 999 Then
                ky = ky + 1
            Else
                Application.DoEvents()
                ky = 0
            End If
        Next i

        pt.Dispose()
    End Sub

    ''' <summary>
    ''' Forward elimination of one block in the split solve. Local rows 1 to k2−k1+1 correspond to
    ''' reduced rows k1 to k2, and Tf is indexed by the reduced row. Unlike Solver1A, the pivot row
    ''' is divided including its diagonal, so the diagonal becomes 1, and updates reach only local
    ''' rows up to nn. A zero diagonal shows a message and ends the process.
    ''' </summary>
    Private Sub Solver1AD(ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer, ByVal nn As Integer)
        Dim strd, stra As String
        Dim kd, kb, kc, ky As Integer
        Dim k, jj, jk, kr, jx As Integer
        Dim fw, st1 As Single
        Dim c2 As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim Ud() As Double

        strd = ""
        stra = "ｿﾙﾊﾞｰ1AD 計算中   "
        Call TimCal(1, strd)
        stra = stra + strd
        pt.Clear(System.Drawing.Color.White)
        pt.DrawString(stra, fnt, brs, 1, 1)

        kb = 2 * mh - 1
        ReDim Ud(kb)

        fw = (k2 - k1 + 1) / 10 - 0.001
        st1 = fw
        Application.DoEvents()
        ky = 0
        For k = 1 To k2 - k1 + 1
            '左下三角行列成分の計算
            kr = k + mh - 1
            ' kr is the last local row that row k can reach: mh − 1 rows below, capped at nn.
            If kr > nn Then kr = nn
            kd = kb
            If k + kd - mh > Neff Then kd = Neff - k + mh
            c2 = Tk(k, mh) '対角
            If c2 = 0 Then
                stra = "ソルバーの変数No." + LTrim(Str(k + k1 - 1))
                stra = stra + "でピボットエラー！"
                stra = stra + vbCrLf + "計算を中止します。"
                MsgBox(stra, , "計算エラー")
                End
            End If
            ' Ud keeps the scaled row so that the updates below use fixed values.
            For jx = mh To kd
                Ud(jx) = Tk(k, jx) / c2
                Tk(k, jx) = Ud(jx)
            Next jx
            Tf(k + k1 - 1) = Tf(k + k1 - 1) / c2
            ' For row jj, c2 is its entry in column k, at band column mh − kc. Subtracting c2·Ud,
            ' shifted left by kc, also zeroes that entry, because Ud(mh) = 1.
            For jj = k + 1 To kr
                kc = jj - k
                c2 = Tk(jj, mh - kc) ' 係数
                If c2 <> 0.0 Then
                    For jk = mh To kd
                        If Ud(jk) <> 0.0 Then
                            Tk(jj, jk - kc) = Tk(jj, jk - kc) - c2 * Ud(jk)
                        End If
                    Next jk
                    Tf(jj + k1 - 1) = Tf(jj + k1 - 1) - c2 * Tf(k + k1 - 1)
                End If
            Next jj
            st1 = st1 - 1
            If st1 <= 0 Then
                stra = "ｿﾙﾊﾞｰ1AD  k=" + Str(k) + "  "
                Call TimCal(1, strd)
                stra = stra + strd
                pt.Clear(System.Drawing.Color.White)
                pt.DrawString(stra, fnt, brs, 1, 1)
                st1 = fw
            End If
            If ky < 999 Then
                ky = ky + 1
            Else
                Application.DoEvents()
                ky = 0
            End If
        Next k

        pt.Dispose()

    End Sub
    ''' <summary>
    ''' Back-substitution for the symmetric band after Solver1. Tf(nx) must already be final; the
    ''' Shown handler ensures this by dividing by Tk(nx, 1). Each earlier row subtracts its band
    ''' entries times the later solutions, divided by its own diagonal. Example: a row with diagonal
    ''' 4, next entry 2, Tf(kx+1) = 3 and Tf(kx) = 1.5 after Solver1 gives 1.5 − 6/4 = 0.
    ''' </summary>
    Private Sub Solver2(ByVal mb As Integer, ByVal nx As Integer)
        Dim strd, stra As String
        Dim kx, ky As Integer
        Dim ik, jk As Integer
        Dim c As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        strd = ""
        stra = "ｿﾙﾊﾞｰ2 計算中   "
        Call TimCal(1, strd)
        stra = stra + strd
        pt.Clear(System.Drawing.Color.White)
        pt.DrawString(stra, fnt, brs, 1, 1)

        For kx = nx - 1 To 1 Step -1
            c = 0
            ky = mb
            If kx + mb - 1 > nx Then ky = nx - kx + 1
            For jk = 2 To ky
                ik = jk + kx - 1
                c = c + Tk(kx, jk) * Tf(ik)
            Next jk
            Tf(kx) = Tf(kx) - c / Tk(kx, 1)
        Next kx

        pt.Dispose()
    End Sub
    ''' <summary>
    ''' Back-substitution for the full band after Solver1A. Each row's right side of the diagonal is
    ''' already divided by the diagonal, so each earlier row only subtracts those entries times the
    ''' later solutions. Tf(nx) must be divided by Tk(nx, mb) first.
    ''' </summary>
    Private Sub Solver2A(ByVal mb As Integer, ByVal nx As Integer)
        Dim strd, stra As String
        Dim kx, jk, ik, kj, kd As Integer
        Dim d As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        strd = ""
        stra = "ｿﾙﾊﾞｰ2A 計算中   "
        Call TimCal(1, strd)
        stra = stra + strd
        pt.Clear(System.Drawing.Color.White)
        pt.DrawString(stra, fnt, brs, 1, 1)

        For kx = nx - 1 To 1 Step -1
            d = 0
            kd = mb
            If kx + mb - 1 > nx Then kd = nx - kx + 1
            For jk = 2 To kd
                ik = jk + kx - 1
                ' Column kx + jk − 1 sits at band column mb + jk − 1.
                kj = mb + jk - 1
                d = d + Tk(kx, kj) * Tf(ik)
            Next jk
            Tf(kx) = Tf(kx) - d
        Next kx

        pt.Dispose()
    End Sub

    ''' <summary>
    ''' Back-substitution for reduced rows k2 down to k1 of one block, reading row kx from local row
    ''' kx − k1 + 1. Solver1AD left a unit diagonal, so there is no division, and later rows,
    ''' including the next block's solved rows, are read from Tf.
    ''' </summary>
    Private Sub Solver2AD(ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer)
        Dim strd, stra As String
        Dim jk, ik, kj, ky, kx As Integer
        Dim d As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        strd = ""
        stra = "ｿﾙﾊﾞｰ2AD 計算中   "
        Call TimCal(1, strd)
        stra = stra + strd
        pt.Clear(System.Drawing.Color.White)
        pt.DrawString(stra, fnt, brs, 1, 1)

        For kx = k2 To k1 Step -1
            d = 0
            ky = mh
            If kx + ky - 1 > Neff Then ky = Neff - kx + 1
            For jk = 2 To ky
                ik = jk + kx - 1
                kj = mh + jk - 1
                d = d + Tk(kx - k1 + 1, kj) * Tf(ik)
            Next jk
            Tf(kx) = Tf(kx) - d
        Next kx

        pt.Dispose()
    End Sub
    ''' <summary>
    ''' Adds the element matrix into the symmetric upper band Tk using the reduced numbers in
    ''' NPrefer; pairs involving a fixed-zero variable (0) are skipped. A pair whose row number
    ''' exceeds its column number is swapped so it lands in the upper band. Example: reduced numbers
    ''' 7 and 4 go to Tk(4, 4), which is column 7 of row 4.
    ''' </summary>
    Private Sub Store()
        Dim i, j, k, ks, l, m As Integer

        For i = 1 To Nvar      'ＦＥＭマトリックス第i行
            k = NPrefer(i)  ' 縮小マトリックスの変数番号
            If k > 0 Then
                For j = i To Nvar 'ＦＥＭマトリックス第j列
                    ks = NPrefer(j) ' 縮小マトリックスの変数番号
                    If ks > 0 Then
                        m = k
                        If m > ks Then ' 上三角の行と列に並べ替え
                            l = m
                            m = ks
                            ks = l
                        End If
                        Tk(m, ks - m + 1) = Tk(m, ks - m + 1) + Ek(i, j) ' バンド形式で集積
                    End If
                Next j
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Adds the whole element matrix into the full band: row k, column kc goes to Tk(k, kc + mh −
    ''' k). Example: mh = 5, row 10 and column 12 give Tk(10, 7).
    ''' </summary>
    Private Sub StoreA(ByVal mh As Integer)
        Dim i, j, k, kc, ku As Integer

        For i = 1 To Nvar
            k = NPrefer(i)
            If k > 0 Then
                For j = 1 To Nvar
                    kc = NPrefer(j)
                    If kc > 0 Then
                        ku = kc + mh - k
                        Tk(k, ku) = Tk(k, ku) + Ek(i, j)
                    End If
                Next j
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Works like StoreA, but keeps only rows nbase + i1 to nbase + i2 and stores them at local row
    ''' k − nbase of the current block.
    ''' </summary>
    Private Sub StoreAD(ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, ByVal i2 As Integer)
        Dim i, j, k, kc, ku, kr As Integer
        Dim iz1, iz2 As Integer

        iz1 = nbase + i1
        iz2 = nbase + i2

        For i = 1 To Nvar
            k = NPrefer(i)
            If iz1 <= k And k <= iz2 Then
                kr = k - nbase
                For j = 1 To Nvar
                    kc = NPrefer(j)
                    If kc > 0 Then
                        ku = kc + mh - k
                        Tk(kr, ku) = Tk(kr, ku) + Ek(i, j)
                    End If
                Next j
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Adds to fbuf the integral over face k of element ie of T·n. T = (B Bᵀ − ½|B|² I)/rmyu0 is
    ''' built from the nodal TUvec values, and n is the unit normal of the face. n is computed from
    ''' the face centre and two midside nodes, so its direction follows the order of the face's
    ''' nodes.
    ''' </summary>
    Private Sub SurfMagForce2(ByVal ie As Integer, ByVal k As Integer, ByVal rmyu0 As Single, ByRef fbuf() As Double)
        Dim dux(20), duy(20), duz(20) As Double
        Dim i As Integer, jxs, jts, jj, j, jx, jb, jt, i3, inode, mi, kd, jyi, jzi As Integer
        Dim cax, cay, caz, cgx, cgy, cgz, clx, cmx, cnx, clr As Double
        Dim ax2, ay2, az2, ax3, ay3, az3, ax4, ay4, az4 As Double
        Dim dummy, JacobS, pa, do1 As Double
        Dim cft(3, 3), FA(3), ABITS(3), clxp(3) As Double
        Dim m1, NBUF(8) As Integer

        If KindElem = 0 Then
            jb = 8
            jt = 4
            jj = 20 '２次形状関数
            Call SurfaceCond(k, m1, NBUF, ABITS)
        End If
        For j = 1 To jj
            '要素の節点ループ
            mi = NNelem(ie, j)
            XE(j) = Xdata(mi)
            YE(j) = Ydata(mi)
            ZE(j) = Zdata(mi)
            jx = Kcomp(mi)
            kd = 3 * (jx - 1)
            dux(j) = TUvec(kd + 1)
            duy(j) = TUvec(kd + 2)
            duz(j) = TUvec(kd + 3)
        Next j
        '面中心の計算
        cgx = 0
        cgy = 0
        cgz = 0
        ' The face centre is the mean of the four nodes at even NBUF positions; those at positions
        ' 2 and 4 are also kept for the normal.
        For j = 2 To jb Step 2
            i = NBUF(j) '面の辺中央の節点
            cgx = cgx + XE(i)
            cgy = cgy + YE(i)
            cgz = cgz + ZE(i)
            Select Case j
                Case 2
                    ax3 = XE(i)
                    ay3 = YE(i)
                    az3 = ZE(i)
                Case 4
                    ax4 = XE(i)
                    ay4 = YE(i)
                    az4 = ZE(i)
            End Select
        Next j
        ax2 = cgx / jt ' 面中心座標
        ay2 = cgy / jt
        az2 = cgz / jt
        '面の単位法線ベクトルを求める。
        clx = (ay3 - ay2) * (az4 - az2)
        ' The normal is (P2 − C) × (P4 − C), with C the centre and P2, P4 those two nodes; it is
        ' then divided by its length.
        clx = clx - (az3 - az2) * (ay4 - ay2)
        cmx = (az3 - az2) * (ax4 - ax2)
        cmx = cmx - (ax3 - ax2) * (az4 - az2)
        cnx = (ax3 - ax2) * (ay4 - ay2)
        cnx = cnx - (ay3 - ay2) * (ax4 - ax2)
        clr = Math.Sqrt(clx * clx + cmx * cmx + cnx * cnx)
        clxp(1) = clx / clr ' 法線単位ベクトル(X軸方向，Y軸方向、Z軸方向）
        clxp(2) = cmx / clr
        clxp(3) = cnx / clr

        If KindElem = 0 Then '６面体要素の場合
            Select Case m1 '縮小Ｒマトリックス面指定
                Case 1 : jyi = 1 : jzi = 2 : i3 = 3
                Case 2 : jyi = 1 : jzi = 3 : i3 = 2
                Case 3 : jyi = 2 : jzi = 3 : i3 = 1
            End Select

            inode = 0
            For jxs = 1 To Ngaus
                ABITS(jyi) = PosGaus(jxs)
                For jts = 1 To Ngaus
                    ABITS(jzi) = PosGaus(jts)
                    inode = inode + 1 '積分点番号
                    '形状関数Nm(ξ,η,ζ)、　∂N/∂ξ、∂N/∂η、∂N/∂ζ
                    Call ShapeFunc(1, ABITS(1), ABITS(2), ABITS(3))
                    '面のヤコビアン
                    Call JacobElem2(ie, inode, JacobS, NBUF)

                    dummy = 0
                    For j = 1 To 3
                        pa = RinvJ(j, i3)
                        dummy = dummy + pa * pa
                    Next j
                    ' Area element: the norm of column i3 of RinvJ after JacobElem2, times the two
                    ' Gauss weights.
                    dummy = Math.Sqrt(dummy) * WeightG(jxs) * WeightG(jts)
                    cax = 0
                    cay = 0
                    caz = 0
                    For jt = 1 To 8
                        i = NBUF(jt) '面の節点
                        cax = cax + Shape(i) * dux(i) 'Ｘ軸方向
                        cay = cay + Shape(i) * duy(i) 'Ｙ軸方向
                        caz = caz + Shape(i) * duz(i) 'Ｚ軸方向
                    Next jt
                    ' do1 is half of |B|². Example: B = (1, 0, 0) and n = (1, 0, 0) give a
                    ' traction of (0.5/rmyu0, 0, 0).
                    do1 = 0.5 * (cax * cax + cay * cay + caz * caz)
                    cft(1, 1) = (cax * cax - do1) / rmyu0
                    cft(1, 2) = cax * cay / rmyu0
                    cft(1, 3) = cax * caz / rmyu0
                    cft(2, 1) = cft(1, 2)
                    cft(2, 2) = (cay * cay - do1) / rmyu0
                    cft(2, 3) = cay * caz / rmyu0
                    cft(3, 1) = cft(1, 3)
                    cft(3, 2) = cft(2, 3)
                    cft(3, 3) = (caz * caz - do1) / rmyu0
                    'Maxwellの応力テンソル法による各力の計算
                    For j = 1 To 3
                        FA(j) = 0
                        For i = 1 To 3
                            FA(j) = FA(j) + cft(j, i) * clxp(i)
                        Next i
                        fbuf(j) = fbuf(j) + FA(j) * dummy
                    Next j
                Next jts
            Next jxs
        End If

    End Sub
    ''' <summary>
    ''' Turns the solved Tf into nodal vectors. It clears TUvec (and TUvec2), sets Tf(0) = 0 so
    ''' fixed-zero variables read as zero, adds every element's extrapolated values through
    ''' ElemMatrixV, and then averages by the element counts Nw and Nw2. For the static kinds, TUA
    ''' gets the magnitude at each node, which ElemMatrix reads in the next iteration.
    ''' </summary>
    Private Sub VectorCalc()
        Dim avec As Double
        Dim i, j, jj, jx, k, lc, nx As Integer

        If KindField < 3 Then
            lc = 3
        Else
            lc = 6
        End If
        nx = lc * Npoint

        If KindField < 3 Then
            For i = 1 To nx
                TUvec(i) = 0
            Next i
        Else
            For i = 1 To nx
                TUvec(i) = 0
                TUvec2(i) = 0
            Next i
        End If
        Tf(0) = 0

        Application.DoEvents()
        k = 0
        For j = 1 To Nelem

            Call ElemMatrixV(j)
            If k < 99 Then
                k = k + 1
            Else
                Application.DoEvents()
                k = 0
            End If
        Next j

        ' Averaging example: a node shared by four elements with a summed Bx of 8 gets 2.
        For i = 1 To Npoint
            jx = lc * (i - 1)
            For jj = 1 To lc
                '複数の要素に共通する節点について
                TUvec(jx + jj) = TUvec(jx + jj) / Nw(i)
                '準定常場
                If KindField = 3 Then
                    ' Nodes that touch no element with DataMat(,2) > 0 get zero current density.
                    If Nw2(i) > 0 Then
                        TUvec2(jx + jj) = TUvec2(jx + jj) / Nw2(i)
                    Else
                        TUvec2(jx + jj) = 0
                    End If
                End If
            Next jj
        Next i

        If KindField < 3 Then
            For i = 1 To Npoint
                jx = 3 * (i - 1)
                avec = 0
                For jj = 1 To 3
                    avec = avec + TUvec(jx + jj) ^ 2
                Next jj
                TUA(i) = Math.Sqrt(avec)
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Order of work: open the results header; renumber the nodes for a narrow band; run
    ''' InitialSet1; set the band width and memory; then loop over loads, assembly, boundary
    ''' conditions, solver, VectorCalc and the convergence check. After that come the result and
    ''' force output for the KindField, the maximum table, and closing SwK.
    ''' </summary>
    Private Sub ElMa3DCal4_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim janako, dum, stra, strc, strn As String
        Dim i, j, k, jx, mb, mh, iter, kt, ld, mx, nbx As Integer
        Dim le, Fvalue1, ela, NKmaxS As Single
        Dim bb, bba, bbs, vbx, dum1, dum2, dum3 As Double
        Dim pt As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brs As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        ' Shown comes once the window is on screen, so that it paints during the long run.
        Me.Show()

        strn = ""
        dum = ""

        ' TimCal(0) is called once, before any of the TimCal(1) status strings below.
        Call TimCal(0, dum)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Fw1 = 0
        Fw2 = 100
        ' The result file is opened first, because every ResFile and force routine writes to SwK.
        Call ResFile1U()

        ' A Single copy of NKmax is the denominator of the progress fraction.
        NKmaxS = NKmax
        Call GausSet()

        Dim XBuf(Npoint) As Single
        Dim YBuf(Npoint) As Single
        Dim ZBuf(Npoint) As Single
        Call AxisValueTreat(XBuf, YBuf, ZBuf)
        ReDim Kcomp(Npoint)
        ' Kcomp starts as the identity. BandWidth2 and PnumImproveNew then reorder the nodes using
        ' the coordinates that AxisValueTreat prepared in XBuf, YBuf and ZBuf, which are released
        ' once renumbering is done.
        For i = 1 To Npoint
            Kcomp(i) = i
        Next i

        'バンド幅最小の探索
        Call BandWidth2(kt, Kcomp)
        'バンド幅の改善
        Call PnumImproveNew(mb, kt, XBuf, YBuf, ZBuf)
        Erase XBuf
        Erase YBuf
        Erase ZBuf

        ' InitialSet1 must follow the renumbering, because Lcomp and the reduced numbers follow
        ' Kcomp.
        Application.DoEvents()
        '初期設定処理１
        Call InitialSet1()

        ' TrSet fills Tr, the Gauss-point-to-node table used by ElecField and ElemMatrixV.
        If KindElem = 0 Then '６面体要素の場合
            '座標変換マトリックス
            Call TrSet(Tr)
        End If

        'バンド幅の最大
        Call BandWidth(mb)
        ' mb from BandWidth is the half width including the diagonal. The symmetric kinds store mb
        ' columns; eddy currents need the full band of 2mb − 1 columns, so mb = 40 gives mh = 79.
        If KindField < 3 Then
            NDmatrix = 1
            mh = mb
            ReDim Ua(mh)
        Else
            mh = 2 * mb - 1
        End If

        'Solverへの入力メモリー
        Call MemorySet(mh)
        'ファイル出力
        Call ResFile2(mh)
        '演算用の分割標示
        If NDmatrix > 1 Then Label2.Text = "分割計算を実施しています。"

        'ＦＥＭ方程式の計算
        ld = 0
        ' ld ends the loop, iter > 0 marks a result that may be written, and k is the iteration
        ' number.
        iter = 0
        k = 1
        ' Each pass relies on Tf, and on Tk in the unsplit case, being clear. FluxSet, QelecSet
        ' and QintSet add their sources into Tf before assembly, and the end of the pass clears
        ' both arrays again for the next pass.
        Do
            '要素剛性マトリックス
            If NKmax = 1 Then
                janako = "要素計算中"
            Else
                janako = "iter=" + Str(k) + " 要素計算"
            End If
            Call TimCal(1, dum)
            janako = janako + "   " + dum
            pt.Clear(System.Drawing.Color.White)
            pt.DrawString(janako, fnt, brs, 1, 1)

            ' Each iteration adds about one unit to Fvalue1 (0.2 here on later iterations, then
            ' 0.2 + 0.6, or 0.8 on the split path), so 100·Fvalue1/NKmaxS approximates the
            ' percentage done.
            If k > 1 Then
                Fvalue1 = Fvalue1 + 0.2
                ProgressBar1.Value = 100 * Fvalue1 / NKmaxS
                le = TimeLap(Timst, Now)
                ela = NKmaxS - Fvalue1
                Call ReqTime(Fvalue1, ela, le)
            End If

            '節点法線磁束
            If Nflux > 0 Then Call FluxSet()
            '節点電荷
            If NelecP > 0 Then Call QelecSet()
            '内部磁界
            If KindField <> 1 Then Call QintSet()

            '標準方程式
            If KindField < 3 Or NDmatrix < 2 Then
                ' Unsplit path: every element is assembled straight into Tk. Eddy currents use
                ' ElemMatrixC with a zero window and the full-band StoreA.
                Application.DoEvents()
                jx = 0
                For j = 1 To Nelem

                    janako = "要素" + Str(j) + "   "
                    Call TimCal(1, dum)
                    janako += dum
                    pt.Clear(System.Drawing.Color.White)
                    pt.DrawString(janako, fnt, brs, 1, 1)
                    If KindField < 3 Then
                        Call ElemMatrix(j, k)
                        '全体マトリックス
                        Call Store()
                    Else
                        nbx = 0
                        ' With NDmatrix = 1 the window arguments are not read, and ElemMatrixC
                        ' sets nbx only in its split branch.
                        Call ElemMatrixC(j, mb, 0, 0, 0, nbx)
                        Call StoreA(mb)
                    End If

                    If jx < 99 Then
                        jx = jx + 1
                    Else
                        Application.DoEvents()
                        jx = 0
                    End If
                Next j

                '境界条件、変数の数、定数項
                If NKmax = 1 Then
                    janako = "ｿﾙﾊﾞｰ計算中"
                Else
                    janako = "iter=" + Str(k) + " ｿﾙﾊﾞｰ計算"
                End If
                Call TimCal(1, dum)
                janako = janako + "   " + dum
                pt.Clear(System.Drawing.Color.White)
                pt.DrawString(janako, fnt, brs, 1, 1)
                Fvalue1 = Fvalue1 + 0.2
                ProgressBar1.Value = 100 * Fvalue1 / NKmaxS

                If NKmax > 1 Then
                    le = TimeLap(Timst, Now)
                    ela = NKmaxS - Fvalue1
                    Call ReqTime(Fvalue1, ela, le)
                End If

                ' Nonzero fixed values are imposed after assembly, because RestCond and RestCondA
                ' rewrite rows and columns of the finished band.
                For j = 1 To NBvar
                    jx = KBfix(j)
                    vbx = VBfix(j)
                    If KindField < 3 Then
                        Call RestCond(jx, mb, vbx)
                    Else
                        Call RestCondA(jx, mb, vbx)
                    End If
                Next j

                'ソルバー
                If KindField < 3 Then
                    '前方消去
                    Call Solver1(mb, Neff)
                    '最終行の解
                    Tf(Neff) = Tf(Neff) / Tk(Neff, 1)
                    Application.DoEvents()
                    '後方代入
                    Call Solver2(mb, Neff)

                Else
                    '前方消去
                    Call Solver1A(mb, Neff)
                    '最終行の解
                    Tf(Neff) = Tf(Neff) / Tk(Neff, mb)
                    Application.DoEvents()
                    '後方代入
                    Call Solver2A(mb, Neff)
                End If
            Else
                '定数項ベクトル退避
                For j = 1 To Neff
                    ' Tfbuf keeps the right-hand side with its loads but without boundary
                    ' conditions, because each MatrixCalcD pass overwrites Tf and applies the
                    ' conditions itself.
                    Tfbuf(j) = Tf(j)
                Next j
                Call MatrixCalcD(mb)
            End If

            '後計算
            If NKmax = 1 Then
                janako = "後計算中"
            Else
                janako = "iter=" + Str(k) + " 後計算"
            End If
            Call TimCal(1, dum)
            janako = janako + "   " + dum
            pt.Clear(System.Drawing.Color.White)
            pt.DrawString(janako, fnt, brs, 1, 1)

            ' The split path skipped the 0.2 solver step, so it adds 0.8 here to keep about one
            ' unit per pass.
            If KindField < 3 Or NDmatrix < 2 Then
                Fvalue1 = Fvalue1 + 0.6
            Else
                Fvalue1 = Fvalue1 + 0.8
            End If
            ProgressBar1.Value = 100 * Fvalue1 / NKmaxS
            le = TimeLap(Timst, Now)
            ela = NKmaxS - Fvalue1
            Call ReqTime(Fvalue1, ela, le)
            Application.DoEvents()

            '各変数の設定
            Call VectorCalc()

            ' Reaching NKmax ends the loop, but iter is set only for a single pass. A nonlinear
            ' run that reaches its limit without converging therefore reports no result.
            If k = NKmax Then
                ld = 1
                If NKmax = 1 Then iter = 1
            Else
                '収束判定
                Call FluctCheck(bb, bba)

                ' From the second iteration on, the loop has converged when bba ≥ bb. The
                ' divergence guard stops when the change grew to between 5 and 10 times the
                ' previous one: with bbs = 1, bb = 7 stops the loop, but bb = 12 does not, since 1
                ' > 1.2 fails. Stopping here leaves iter at 0.
                If k > 1 Then
                    If bba >= bb Then
                        iter = 1
                        ld = 1
                    ElseIf k > 2 AndAlso (bbs > bb * 0.1 And bb > 5 * bbs) Then
                        '発散の防止
                        ld = 1
                    End If

                    ' When the change grew, RelaxCalc combines the new, previous and older
                    ' solutions for each unknown, and the convergence measures and nodal vectors
                    ' are recomputed from the relaxed values.
                    If bb > bbs Then
                        '変化分が大きすぎる場合は緩和
                        For j = 1 To Neff
                            dum1 = Tf(j)
                            dum2 = TfOld(j)
                            dum3 = TfOldx(j)
                            RelaxCalc(dum1, dum2, dum3)
                            Tf(j) = dum1
                        Next j
                        '再収束判定
                        Call FluctCheck(bb, bba)
                        '再各変数の設定
                        Call VectorCalc()
                    End If
                End If
                ' To continue, the history shifts, the matrix is cleared (unsplit only;
                ' MatrixCalcD clears its own rows), Tf is cleared and k advances.
                If ld = 0 Then
                    '前回の変化量
                    bbs = bb

                    For j = 1 To Neff '解ベクトル
                        TfOldx(j) = TfOld(j)
                        TfOld(j) = Tf(j)
                    Next j

                    If KindField < 3 Or NDmatrix < 2 Then
                        For j = 1 To Neff 'ゼロクリア
                            For mx = 1 To mh
                                Tk(j, mx) = 0
                            Next mx
                        Next j
                    End If

                    For j = 1 To Neff
                        Tf(j) = 0
                    Next j
                    k = k + 1
                End If
            End If

        Loop Until ld > 0

        ' Results are written only when one was accepted; otherwise a single failure line is
        ' written.
        If iter > 0 Then
            Call ResFile3(k)
            Application.DoEvents()

            '電磁場に関するプログラム
            Select Case KindField
                Case 0 '静電界
                    If NelecP > 0 Then
                        '節点電荷
                        Call ElecForce()
                    End If
                    '電荷部に作用するクーロン力
                    Call ElecForce2()
                Case 1 '静磁界（電流なし）
                    '磁性体の並進力
                    If KMenv > 0 And NMdivMax > 0 Then Call MagForce2()
                Case 2 '静磁界（電流有り）
                    Call ForceCalc()
                    If KMenv > 0 And NMdivMax > 0 Then Call MagForce2()
                ' ResFile4 must come before EddyPower, which reads the values ResFile4 leaves in
                ' TUvec, and Impedance must come before ResFile5, which prints its arrays.
                Case 3 '準定常電磁界
                    Call ResFile4()
                    '材料別の渦電力
                    Call EddyPower()
                    If KindElem = 0 Then
                        'インピーダンス計算
                        Call Impedance()
                        '出力（４）
                        Call ResFile5()
                    End If
            End Select
            Call ResFile6()
        Else
            strn = "解が収束しませんでした！"
            SwK.WriteLine(strn)
        End If

        ProgressBar1.Value = 100
        Call TimCal(1, dum)
        ' The free-memory value, divided by 1000, is logged on the end line.
        Dim mspace As Single = Int(FreeMemoryGet() / 1000)

        janako = "END   " + dum + "   " + Str(mspace) + "MB free"
        SwK.WriteLine(janako)

        '最後のアクション
        SwK.Close()
        Label1.Text = "計算終了！"
        Label2.Text = "計算結果をファイルへ出力しました。"
        Label3.Text = janako

        If iter > 0 Then
            stra = "計算が終了しました。"
            stra = stra + Cr + CalcRes
        Else
            stra = strn
        End If
        strc = "計算確認"
        Me.BringToFront()
        ' In batch mode (KindBatch ≠ 0) no message box is shown and Kfinish = 1 is set instead; in
        ' both cases the form then closes.
        If KindBatch = 0 Then
            MsgBox(stra, , strc)
        Else
            Kfinish = 1
        End If

        pt.Dispose()
        Me.Close()

    End Sub


End Class
