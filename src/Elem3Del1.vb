''' <summary>
''' Deletes the elements MIN to MAX: the elements left and the nodes that they still use are
''' renumbered, and the boundary rows of removed nodes and elements are dropped.
''' </summary>
Public Class Elem3Del1

    Private Sub Elem3Del1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Text = "要素番号の範囲（1～" & Str(Nelem) & "）"
        TextBox1.Text = ""
        TextBox2.Text = ""
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, j, k, nc, mprp, ne, np, kmin, kmax As Integer
        kmin = Val(TextBox1.Text)
        kmax = Val(TextBox2.Text)
        ' At least one element must be left.
        If kmin < 1 Or kmin > kmax Or kmax > Nelem Or kmax - kmin + 1 >= Nelem Then
            MsgBox("要素削除のデータが正しくありません！", MsgBoxStyle.OkOnly, "データ入力エラー")
            Exit Sub
        End If
        ' nc is the number of nodes per element.
        If KindElem = 0 Then nc = 20
        ' mprp is the number of boundary values per row that are carried over.
        If KindField < 3 Then mprp = Ndim Else mprp = 4

        '削除要素の登録と残る要素の新番号
        ReDim Kdel(Nelem)
        Dim noE(Nelem) As Integer
        Ndel = 0 : ne = 0
        For i = 1 To Nelem
            If i >= kmin And i <= kmax Then
                Kdel(i) = 1 : Ndel += 1
            Else
                ' noE holds the new number of each kept element and 0 for a deleted one. For
                ' example, deleting 2 to 3 of 5 elements gives noE = 1, 0, 0, 2, 3.
                ne += 1 : noE(i) = ne
            End If
        Next

        '残る要素が使う節点の新番号（0は削除）
        ReDim NoRestP(Npoint)
        For i = 1 To Nelem
            If Kdel(i) = 0 Then
                For j = 1 To nc
                    ' A node used only by deleted elements stays 0 and is dropped.
                    NoRestP(NNelem(i, j)) = 1
                Next
            End If
        Next
        np = 0
        For i = 1 To Npoint
            ' The marks become consecutive numbers; for example, the marks 1, 0, 1, 1 give 1, 0,
            ' 2, 3.
            If NoRestP(i) > 0 Then np += 1 : NoRestP(i) = np
        Next

        '要素データ（ReDimで消えるため元の配列を残して詰め直す）
        Dim nnb(,) As Integer = NNelem
        Dim nmb() As Integer = NumMat
        ReDim NNelem(ne, nc)
        ReDim NumMat(ne)
        For i = 1 To Nelem
            If Kdel(i) = 0 Then
                NumMat(noE(i)) = nmb(i)
                For j = 1 To nc
                    ' Every node of a kept element was marked above, so its new number is never 0.
                    NNelem(noE(i), j) = NoRestP(nnb(i, j))
                Next
            End If
        Next

        '節点座標
        Dim xb() As Single = Xdata, yb() As Single = Ydata, zb() As Single = Zdata
        ReDim Xdata(np) : ReDim Ydata(np) : ReDim Zdata(np)
        For i = 1 To Npoint
            k = NoRestP(i)
            If k > 0 Then
                Xdata(k) = xb(i) : Ydata(k) = yb(i) : Zdata(k) = zb(i)
            End If
        Next

        '節点の境界条件
        Dim nrpb() As Integer = NrestP
        Dim jdpb(,) As Integer = JdirectP
        Dim vdpb(,) As Single = VdirectP
        k = 0
        For i = 1 To NboundP
            ' One pass counts the rows to size the arrays, and a second fills them. Rows on
            ' removed nodes are dropped, and node numbers are rewritten.
            If NoRestP(nrpb(i)) > 0 Then k += 1
        Next
        ReDim NrestP(k) : ReDim JdirectP(k, 4) : ReDim VdirectP(k, 4)
        k = 0
        For i = 1 To NboundP
            If NoRestP(nrpb(i)) > 0 Then
                k += 1
                NrestP(k) = NoRestP(nrpb(i))
                For j = 1 To mprp
                    JdirectP(k, j) = jdpb(i, j) : VdirectP(k, j) = vdpb(i, j)
                Next
            End If
        Next
        NboundP = k : NboundPb = k

        '節点電荷
        Dim kepb() As Integer = KelecP
        Dim qepb() As Single = QelecP
        k = 0
        For i = 1 To NelecP
            If NoRestP(kepb(i)) > 0 Then k += 1
        Next
        ReDim KelecP(k) : ReDim QelecP(k)
        k = 0
        For i = 1 To NelecP
            If NoRestP(kepb(i)) > 0 Then
                k += 1
                KelecP(k) = NoRestP(kepb(i)) : QelecP(k) = qepb(i)
            End If
        Next
        NelecP = k : NelecPb = k

        '面の境界条件
        Dim nrsb(,) As Integer = NrestS
        Dim jdsb(,) As Integer = JdirectS
        Dim vdsb(,) As Single = VdirectS
        k = 0
        For i = 1 To NboundS
            ' Face rows are keyed by element. A deleted element has noE = 0, so its rows go, while
            ' the face number is kept.
            If noE(nrsb(i, 1)) > 0 Then k += 1
        Next
        ReDim NrestS(k, 2) : ReDim JdirectS(k, 4) : ReDim VdirectS(k, 4)
        k = 0
        For i = 1 To NboundS
            If noE(nrsb(i, 1)) > 0 Then
                k += 1
                NrestS(k, 1) = noE(nrsb(i, 1)) : NrestS(k, 2) = nrsb(i, 2)
                For j = 1 To mprp
                    JdirectS(k, j) = jdsb(i, j) : VdirectS(k, j) = vdsb(i, j)
                Next
            End If
        Next
        NboundS = k : NboundSb = k

        '電束・磁束固定境界の面
        Dim ksfb(,) As Integer = KsurfFlux
        Dim pnb() As Single = Pnorm
        k = 0
        For i = 1 To Nflux
            If noE(ksfb(i, 1)) > 0 Then k += 1
        Next
        ReDim KsurfFlux(k, 2) : ReDim Pnorm(k)
        k = 0
        For i = 1 To Nflux
            If noE(ksfb(i, 1)) > 0 Then
                k += 1
                KsurfFlux(k, 1) = noE(ksfb(i, 1)) : KsurfFlux(k, 2) = ksfb(i, 2) : Pnorm(k) = pnb(i)
            End If
        Next
        Nflux = k : Nfluxb = k

        ' The counts change only now, because every loop above still runs over the old Nelem and
        ' Npoint.
        Nelem = ne
        Npoint = np
        KdataChange = 1

        '終了
        AnalDat6.SaveAsk("要素を削除しました。")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
