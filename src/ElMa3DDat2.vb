''' <summary>
''' Steps the user through a series of grid tables, one for each value of KStage from 0 to 7, that
''' edit 3D field model input held in arrays such as NumMat, Xdata, DataMat, NrestP and KelecP:
''' element materials and nodes, node coordinates, material data, current-definition kinds,
''' fixed-node and fixed-face constraints, flux faces and node charges. For each stage a Disp method
''' copies the arrays into a new string DataTable bound to DataGrid1, and a matching Store method
''' parses the cells back with Val. Button1 stores the current table when Kchange shows it was
''' touched, moves KStage past stages that have nothing to show and displays the next, opening
''' another form after stage 7. PasteTreat stores the table, snapshots the grid into DataBuf and
''' writes clipboard cells into the arrays, and CancelTreat writes that snapshot back. Stores for
''' stages 4 to 7 drop rows whose first index column is negative and shrink the arrays to match.
''' </summary>
Public Class ElMa3DDat2
    ''' <summary>
    ''' Snapshot of grid cell text taken by PasteTreat before it applies the clipboard, indexed
    ''' (column, row) with rows counted from 0; CancelTreat reads it back into the arrays.
    ''' </summary>
    Dim DataBuf(,) As String
    ''' <summary>
    ''' Inum and Jnum are the 0-based row and column that each Disp scrolls to and that PasteTreat
    ''' and CancelTreat reselect; Button1 resets them to 0. Kchange is set to 1 by any key, mouse-up
    ''' or bulk edit and tells Button1 to store the table before moving on. KStageP holds KStage + 1
    ''' from the last paste, so CancelTreat can tell whether the snapshot belongs to the table now
    ''' shown.
    ''' </summary>
    Dim Inum, Jnum, Kchange, KStageP As Integer
    ''' <summary>
    ''' The table bound to DataGrid1; each Disp method replaces it with a new one, and each Store
    ''' reads its row r - 1 for array entry r.
    ''' </summary>
    Dim Dtx As New DataTable

    ''' <summary>
    ''' Builds the fixed-node table from NrestP, JdirectP and VdirectP. Column 0 is the row's
    ''' running number and column 1 the node. Each pair idim then takes column 2 * idim for its
    ''' constraint flag and 2 * idim + 1 for its value, so with KindField 3 pair 2 (Ay) sits in
    ''' columns 4 and 5.
    ''' </summary>
    Private Sub BDatDisp()
        Dim buf, bufk As String
        Dim idim, i, j, j1, jend As Integer
        Dim dtNew As New DataTable

        buf = "" : bufk = ""
        ' jend counts constraint pairs per row: Ndim while KindField is below 3, otherwise 4,
        ' which is the three A components plus the potential columns added for KindField 3.
        If KindField < 3 Then jend = Ndim Else jend = 4
        Select Case KindField
            Case 0
                Label1.Text = "電位固定･非固定の節点の入力"
                buf = ""
            Case 1
                Label1.Text = "磁位固定･非固定の節点の入力"
                buf = ""
            Case 2
                Label1.Text = "Ａ固定･非固定の節点の入力"
                buf = "Ａ：磁気ベクトルポテンシャル"
            Case 3
                Label1.Text = "変数固定･非固定の節点の入力"
                buf = "Ａ：磁気ベクトルポテンシャル"
        End Select
        Label2.Text = buf & "   ［拘束区分］0:非固定、1:固定"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        ' Kind 2 shows Button3 for the bulk copy and Buttons 4 to 6 for copy, paste and cancel.
        Call ButtonDisp(2)
        dtNew.MinimumCapacity = NboundP
        dtNew.Columns.Add("固定番号", GetType(String))
        dtNew.Columns.Add("節点番号", GetType(String))
        Select Case KindField
            Case 0
                dtNew.Columns.Add("電位拘束", GetType(String))
                dtNew.Columns.Add("電位値", GetType(String))
            Case 1
                dtNew.Columns.Add("磁位拘束", GetType(String))
                dtNew.Columns.Add("磁位値", GetType(String))
            Case Else
                dtNew.Columns.Add("Ａx拘束", GetType(String))
                dtNew.Columns.Add("Ａx値", GetType(String))
                dtNew.Columns.Add("Ａy拘束", GetType(String))
                dtNew.Columns.Add("Ａy値", GetType(String))
                dtNew.Columns.Add("Ａz拘束", GetType(String))
                dtNew.Columns.Add("Ａz値", GetType(String))
                If KindField = 3 Then
                    dtNew.Columns.Add("電位拘束", GetType(String))
                    dtNew.Columns.Add("電位値", GetType(String))
                End If
        End Select

        For i = 1 To NboundP
            Dim drow As DataRow
            drow = dtNew.NewRow
            ' Str gives nonnegative numbers a leading space, so 5 becomes " 5"; Val in the Store
            ' methods skips the space.
            drow(0) = Str(i)
            drow(1) = Str(NrestP(i))
            For idim = 1 To jend
                j = 2 * idim
                drow(j) = Str(JdirectP(i, idim))
                drow(j + 1) = Str(VdirectP(i, idim))
            Next idim
            dtNew.Rows.Add(drow)
        Next i
        ' The old table's columns are cleared before the reference moves to the new table; the
        ' grid then rebinds, which raises DataBindingComplete.
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        ' After Button1 these are 0. After a paste or bulk edit they bring the view back to the
        ' edited rows.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the fixed-node table back into the arrays row by row. A row whose node number parses
    ''' below zero (typed as -1) is counted out and then removed; Val gives 0 for non-numeric text,
    ''' so such a row is kept.
    ''' </summary>
    Private Sub BDatStore()
        Dim inow, i, j, idim, jend, inum1 As Integer

        If KindField < 3 Then jend = Ndim Else jend = 4
        inum1 = 0
        For i = 1 To NboundP
            inow = i - 1
            NrestP(i) = Val(Dtx.Rows(inow)(1))
            ' inum1 ends as the number of kept rows, and it is below NboundP only when some node
            ' number is negative.
            If NrestP(i) >= 0 Then inum1 = inum1 + 1
            For idim = 1 To jend
                j = 2 * idim
                JdirectP(i, idim) = Val(Dtx.Rows(inow)(j))
                VdirectP(i, idim) = Val(Dtx.Rows(inow)(j + 1))
            Next idim
        Next i
        ' Example: with NboundP = 4 and node numbers 10, -1, 12, 13, inum1 is 3, the rows for 10,
        ' 12 and 13 become entries 1 to 3, and NboundP becomes 3.
        If inum1 < NboundP Then  'Delete -1 point data
            ' ReDim without Preserve below clears the arrays, so every row is first copied to
            ' these temporaries.
            Dim Nrest0(NboundP) As Integer
            Dim Jdirect0(NboundP, 4) As Integer, Vdirect0(NboundP, 4) As Single
            For i = 1 To NboundP
                Nrest0(i) = NrestP(i)
                For idim = 1 To jend
                    Jdirect0(i, idim) = JdirectP(i, idim)
                    Vdirect0(i, idim) = VdirectP(i, idim)
                Next idim
            Next i
            ' The new bounds are inum1 by 4 whatever jend is, matching the second dimension that
            ' the Disp and paste code index.
            ReDim NrestP(inum1), JdirectP(inum1, 4), VdirectP(inum1, 4)
            inum1 = 0
            ' Kept rows stay in their original order; nothing is sorted or merged, so repeated
            ' node numbers remain as separate rows.
            For i = 1 To NboundP
                If Nrest0(i) >= 0 Then
                    inum1 = inum1 + 1
                    NrestP(inum1) = Nrest0(i)
                    For idim = 1 To jend
                        JdirectP(inum1, idim) = Jdirect0(i, idim)
                        VdirectP(inum1, idim) = Vdirect0(i, idim)
                    Next idim
                End If
            Next i
            ' NboundPb is set to the same new count as NboundP.
            NboundP = inum1 : NboundPb = inum1
        End If
    End Sub
    ''' <summary>
    ''' Same layout as BDatDisp, shifted one column right by the face number. Column 1 is the
    ''' element and column 2 its face, and pair idim uses columns 2 * idim + 1 and 2 * idim + 2, so
    ''' pair 1 sits in columns 3 and 4.
    ''' </summary>
    Private Sub BSDatDisp()
        Dim buf, bufk As String
        Dim idim, i, j, j1, jend As Integer
        Dim dtNew As New DataTable

        buf = "" : bufk = ""
        If KindField < 3 Then jend = Ndim Else jend = 4
        Select Case KindField
            Case 0
                Label1.Text = "電位固定･非固定の面の入力"
                buf = ""
            Case 1
                Label1.Text = "磁位固定･非固定の面の入力"
                buf = ""
            Case 2
                Label1.Text = "Ａ固定･非固定の面の入力"
                buf = "Ａ：磁気ベクトルポテンシャル"
            Case 3
                Label1.Text = "変数固定･非固定の面の入力"
                buf = "Ａ：磁気ベクトルポテンシャル"
        End Select
        Label2.Text = buf & "   ［拘束区分］0:非固定、1:固定"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)
        dtNew.MinimumCapacity = NboundS
        dtNew.Columns.Add("固定番号", GetType(String))
        dtNew.Columns.Add("要素番号", GetType(String))
        dtNew.Columns.Add("面番号", GetType(String))
        Select Case KindField
            Case 0
                dtNew.Columns.Add("電位拘束", GetType(String))
                dtNew.Columns.Add("電位値", GetType(String))
            Case 1
                dtNew.Columns.Add("磁位拘束", GetType(String))
                dtNew.Columns.Add("磁位値", GetType(String))
            Case Else
                dtNew.Columns.Add("Ａx拘束", GetType(String))
                dtNew.Columns.Add("Ａx値", GetType(String))
                dtNew.Columns.Add("Ａy拘束", GetType(String))
                dtNew.Columns.Add("Ａy値", GetType(String))
                dtNew.Columns.Add("Ａz拘束", GetType(String))
                dtNew.Columns.Add("Ａz値", GetType(String))
                If KindField = 3 Then
                    dtNew.Columns.Add("電位拘束", GetType(String))
                    dtNew.Columns.Add("電位値", GetType(String))
                End If
        End Select

        For i = 1 To NboundS
            Dim drow As DataRow
            drow = dtNew.NewRow
            drow(0) = Str(i)
            drow(1) = Str(NrestS(i, 1))
            drow(2) = Str(NrestS(i, 2))
            For idim = 1 To jend
                j = 2 * idim + 1
                drow(j) = Str(JdirectS(i, idim))
                drow(j + 1) = Str(VdirectS(i, idim))
            Next idim
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the fixed-face table back. The element number in column 1 decides deletion, and the
    ''' face number in column 2 moves with its row when negative rows are packed out.
    ''' </summary>
    Private Sub BSDatStore()
        Dim inow, i, j, idim, jend, inum1 As Integer

        If KindField < 3 Then jend = Ndim Else jend = 4
        inum1 = 0
        For i = 1 To NboundS
            inow = i - 1
            NrestS(i, 1) = Val(Dtx.Rows(inow)(1))
            If NrestS(i, 1) >= 0 Then inum1 = inum1 + 1
            NrestS(i, 2) = Val(Dtx.Rows(inow)(2))
            For idim = 1 To jend
                j = 2 * idim + 1
                JdirectS(i, idim) = Val(Dtx.Rows(inow)(j))
                VdirectS(i, idim) = Val(Dtx.Rows(inow)(j + 1))
            Next idim
        Next i
        ' Example: element numbers 3, -1, -1, 8 leave inum1 = 2, so the rows for elements 3 and 8
        ' become entries 1 and 2 and NboundS becomes 2.
        If inum1 < NboundS Then  'Delete -1 point data
            Dim Nrest0(NboundS, 2) As Integer
            Dim Jdirect0(NboundS, 4) As Integer, Vdirect0(NboundS, 4) As Single
            For i = 1 To NboundS
                Nrest0(i, 1) = NrestS(i, 1)
                Nrest0(i, 2) = NrestS(i, 2)
                For idim = 1 To jend
                    Jdirect0(i, idim) = JdirectS(i, idim)
                    Vdirect0(i, idim) = VdirectS(i, idim)
                Next idim
            Next i
            ReDim NrestS(inum1, 2), JdirectS(inum1, 4), VdirectS(inum1, 4)
            inum1 = 0
            For i = 1 To NboundS
                If Nrest0(i, 1) >= 0 Then
                    inum1 = inum1 + 1
                    NrestS(inum1, 1) = Nrest0(i, 1)
                    NrestS(inum1, 2) = Nrest0(i, 2)
                    For idim = 1 To jend
                        JdirectS(inum1, idim) = Jdirect0(i, idim)
                        VdirectS(inum1, idim) = Vdirect0(i, idim)
                    Next idim
                End If
            Next i
            NboundS = inum1 : NboundSb = inum1
        End If
    End Sub
    ''' <summary>
    ''' Kind 0 hides Button3 and Buttons 4 to 6, kind 1 shows only Buttons 4 to 6, kind 2 shows all
    ''' four, and kind 3 shows only Button3. Button5's Enabled state also decides whether Ctrl+V
    ''' pastes in DataGrid1_KeyDown.
    ''' </summary>
    Private Sub ButtonDisp(ByVal kind As Integer)
        If kind < 2 Then
            Button3.Visible = False : Button3.Enabled = False
        Else
            Button3.Visible = True : Button3.Enabled = True
        End If

        If kind = 0 Or kind = 3 Then
            Button4.Visible = False : Button4.Enabled = False
            Button5.Visible = False : Button5.Enabled = False
            Button6.Visible = False : Button6.Enabled = False
        Else
            Button4.Visible = True : Button4.Enabled = True
            Button5.Visible = True : Button5.Enabled = True
            Button6.Visible = True : Button6.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Undoes the last paste by writing the DataBuf snapshot back into the arrays and redisplaying
    ''' the table. DataBuf column j holds grid column j, so each case mirrors its Disp layout and
    ''' the matching paste mapping.
    ''' </summary>
    Private Sub CancelTreat()
        Dim i, inow, j, inum1, jpoint, jnow, iwidth, jend As Integer

        ' iwidth stays 0 unless KindElem is 0, so for other element kinds only material numbers
        ' come back.
        If KindElem = 0 Then iwidth = 20
        ' PasteTreat sets KStageP to KStage + 1. If the stage has changed since then, or before
        ' any paste while KStageP is still 0, the check fails and nothing is restored.
        If KStage <> KStageP - 1 Then
            MsgBox("貼り付けたデータ種類が異なります！", vbOKOnly, "操作エラー")
            Exit Sub
        End If
        ' There is no case for stage 3: its table is shown with ButtonDisp(0), so Button6 is
        ' hidden there.
        Select Case KStage
            Case 0
                For i = 1 To Nelem
                    inow = i - 1
                    ' Snapshot row inow is array entry i, because grid rows count from 0 and the
                    ' arrays from 1.
                    NumMat(i) = Val(DataBuf(1, inow))
                    For j = 1 To iwidth
                        NNelem(i, j) = Val(DataBuf(j + 1, inow))
                    Next j
                Next i
                Call EDatDisp()
            Case 1
                For i = 1 To Npoint
                    inow = i - 1
                    Xdata(i) = Val(DataBuf(1, inow))
                    Ydata(i) = Val(DataBuf(2, inow))
                    Zdata(i) = Val(DataBuf(3, inow))
                Next i
                Call PDatDisp()
            Case 2
                For i = 1 To Nmat
                    inow = i - 1
                    For j = 1 To 2
                        DataMat(i, j) = Val(DataBuf(j, inow))
                    Next j
                Next i
                ' Only KindField 0 and 3 are redrawn here, matching the stores that PasteTreat
                ' runs for stage 2.
                Select Case KindField
                    Case 0
                        Call MDatDisp()
                    Case 3
                        Call MDatDisp2()
                End Select
            Case 4
                ' For stages 4 and 5 the restore covers the rows left after PasteTreat's packing,
                ' because the snapshot was read from the table after it was rebuilt.
                If KindField < 3 Then jend = Ndim Else jend = 4
                For i = 1 To NboundP
                    inow = i - 1
                    NrestP(i) = Val(DataBuf(1, inow))
                    For j = 1 To jend
                        jpoint = 2 * j
                        JdirectP(i, j) = Val(DataBuf(jpoint, inow))
                        VdirectP(i, j) = Val(DataBuf(jpoint + 1, inow))
                    Next j
                Next i
                Call BDatDisp()
            Case 5
                If KindField < 3 Then jend = Ndim Else jend = 4
                For i = 1 To NboundS
                    inow = i - 1
                    NrestS(i, 1) = Val(DataBuf(1, inow))
                    NrestS(i, 2) = Val(DataBuf(2, inow))
                    For j = 1 To jend
                        jpoint = 2 * j + 1
                        JdirectS(i, j) = Val(DataBuf(jpoint, inow))
                        VdirectS(i, j) = Val(DataBuf(jpoint + 1, inow))
                    Next j
                Next i
                Call BSDatDisp()
            Case 6
                For i = 1 To Nflux
                    inow = i - 1
                    KsurfFlux(i, 1) = Val(DataBuf(1, inow))
                    KsurfFlux(i, 2) = Val(DataBuf(2, inow))
                    Pnorm(i) = Val(DataBuf(3, inow))
                Next i
                Call HDatDisp()
            Case 7
                For i = 1 To NelecP
                    inow = i - 1
                    KelecP(i) = Val(DataBuf(1, inow))
                    QelecP(i) = Val(DataBuf(2, inow))
                Next i
                Call FDatDisp()

        End Select
        ' Reselects the cell at the anchor saved by PasteTreat; the grid indexer takes the column
        ' first, then the row.
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)
    End Sub

    ''' <summary>
    ''' Builds the element table. Column 0 is the element number and column 1 its material, and for
    ''' KindElem 0 columns 2 to 21 hold nodes 1 to 20 from NNelem. For other element kinds iheader
    ''' stays 0 and only the first two columns are made.
    ''' </summary>
    Private Sub EDatDisp()
        Dim buf As String, i, j, j1, iheader As Integer
        Dim dtNew As New DataTable

        Label1.Text = "要素データの入力"
        Label2.Text = "" : Label3.Text = ""
        Button3.Text = "材料番号一括設定"

        Call ButtonDisp(2)
        dtNew.MinimumCapacity = Nelem
        dtNew.Columns.Add("要素番号", GetType(String))
        dtNew.Columns.Add("材料番号", GetType(String))

        If KindElem = 0 Then
            iheader = 20
        End If
        For i = 1 To iheader
            buf = "節点順" & Str(i)
            dtNew.Columns.Add(buf, GetType(String))
        Next i

        For i = 1 To Nelem
            Dim drow As DataRow
            drow = dtNew.NewRow
            For j = 0 To iheader + 1
                Select Case j
                    Case 0
                        buf = Str(i)
                    Case 1
                        ' A material number of 0 is shown as 1, and once the table is stored that
                        ' 1 is written back into NumMat.
                        j1 = NumMat(i) : If j1 = 0 Then j1 = 1
                        buf = Str(j1)
                    Case Else
                        buf = Str(NNelem(i, j - 1))
                End Select
                drow(j) = buf
            Next j
            dtNew.Rows.Add(drow)
        Next i
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Stores the material number of every element, and the node numbers only when Koption(2) is
    ''' above 0, the same option that makes the form open on this stage.
    ''' </summary>
    Private Sub EDatStore()
        Dim inow, i, j, iheader As Integer

        If KindElem = 0 Then
            iheader = 20
        End If

        For i = 1 To Nelem
            inow = i - 1
            NumMat(i) = Val(Dtx.Rows(inow)(1))
            If Koption(2) > 0 Then
                For j = 1 To iheader
                    NNelem(i, j) = Val(Dtx.Rows(inow)(j + 1))
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Builds the node-charge table, with the node number from KelecP in column 1 and the charge
    ''' from QelecP in column 2. These values go in without Str, so the String columns hold them
    ''' without a leading space.
    ''' </summary>
    Private Sub FDatDisp()
        Dim i As Integer
        Dim dtNew As New DataTable

        Label1.Text = "節点電荷の入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"

        ' Kind 1 shows copy, paste and cancel but hides Button3, because this stage has no bulk
        ' operation.
        Call ButtonDisp(1)
        dtNew.MinimumCapacity = NelecP
        dtNew.Columns.Add("負荷番号", GetType(String))
        dtNew.Columns.Add("節点番号", GetType(String))
        dtNew.Columns.Add("電荷", GetType(String))
        For i = 1 To NelecP
            Dim drow As DataRow
            drow = dtNew.NewRow
            drow(0) = Str(i)
            drow(1) = KelecP(i)
            drow(2) = QelecP(i)
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Packs rows the same way BDatStore does, keyed on the node number in column 1: rows below
    ''' zero are removed, the rest shift up in order, and NelecP and NelecPb take the new count.
    ''' </summary>
    Private Sub FDatStore()
        Dim inow, i, inum1 As Integer

        inum1 = 0
        For i = 1 To NelecP
            inow = i - 1
            KelecP(i) = Val(Dtx.Rows(inow)(1))
            If KelecP(i) >= 0 Then inum1 = inum1 + 1
            QelecP(i) = Val(Dtx.Rows(inow)(2))
        Next i
        ' Example: node numbers 4, 9, -1 keep two rows and set NelecP to 2.
        If inum1 < NelecP Then  'Delete -1 point data
            Dim K0(NelecP) As Integer, Q0(NelecP) As Single
            For i = 1 To NelecP
                K0(i) = KelecP(i)
                Q0(i) = QelecP(i)
            Next i
            ReDim KelecP(inum1), QelecP(inum1)
            inum1 = 0
            For i = 1 To NelecP
                If K0(i) >= 0 Then
                    inum1 = inum1 + 1
                    KelecP(inum1) = K0(i)
                    QelecP(inum1) = Q0(i)
                End If
            Next i
            NelecP = inum1 : NelecPb = inum1
        End If
    End Sub
    ''' <summary>
    ''' Builds the flux-face table with an element, a face and a flux density on each row. The
    ''' heading of the value column and Label2 come from KindField: 0 names electric flux density
    ''' and 1 magnetic flux density, with outflow counted positive.
    ''' </summary>
    Private Sub HDatDisp()
        Dim buf As String
        Dim i As Integer
        Dim dtNew As New DataTable

        buf = ""
        Select Case KindField
            Case Is = 0
                Label1.Text = "電束固定境界の入力" : Label2.Text = "電束密度ｑ：流出が正"
                buf = "電束密度ｑ"
            Case Is = 1
                Label1.Text = "磁束固定境界の入力" : Label2.Text = "磁束密度ｑ：流出が正"
                buf = "磁束密度ｑ"
        End Select
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"

        Call ButtonDisp(2)
        dtNew.MinimumCapacity = Nflux
        dtNew.Columns.Add("番号", GetType(String))
        dtNew.Columns.Add("要素番号", GetType(String))
        dtNew.Columns.Add("面番号", GetType(String))
        dtNew.Columns.Add(buf, GetType(String))

        For i = 1 To Nflux
            Dim drow As DataRow
            drow = dtNew.NewRow
            drow(0) = Str(i)
            drow(1) = Str(KsurfFlux(i, 1))
            drow(2) = Str(KsurfFlux(i, 2))
            drow(3) = Str(Pnorm(i))
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the flux table back and packs out rows whose element number is below zero; the face
    ''' number and Pnorm move with their row.
    ''' </summary>
    Private Sub HDatStore()
        Dim inow, i, inum1, j As Integer

        inum1 = 0
        For i = 1 To Nflux
            inow = i - 1
            KsurfFlux(i, 1) = Val(Dtx.Rows(inow)(1))
            If KsurfFlux(i, 1) >= 0 Then inum1 = inum1 + 1
            KsurfFlux(i, 2) = Val(Dtx.Rows(inow)(2))
            Pnorm(i) = Val(Dtx.Rows(inow)(3))
        Next i

        ' Example: Nflux = 3 with element numbers 7, -1, 2 gives two kept rows, so Nflux and
        ' Nfluxb both become 2.
        If inum1 < Nflux Then  'Delete -1 point data
            Dim K0(Nflux, 2) As Integer, P0(Nflux) As Single
            For i = 1 To Nflux
                For j = 1 To 2
                    K0(i, j) = KsurfFlux(i, j)
                Next j
                P0(i) = Pnorm(i)
            Next i
            ReDim KsurfFlux(inum1, 2), Pnorm(inum1)
            inum1 = 0
            For i = 1 To Nflux
                If K0(i, 1) >= 0 Then
                    inum1 = inum1 + 1
                    For j = 1 To 2
                        KsurfFlux(inum1, j) = K0(i, j)
                    Next j
                    Pnorm(inum1) = P0(i)
                End If
            Next i
            Nflux = inum1 : Nfluxb = inum1
        End If
    End Sub
    ''' <summary>
    ''' Shows one definition-kind code per material from KindJdef. Label2 lists the codes only when
    ''' KindElem is 0, and with KindField 2 it adds the magnetisation codes 2 and 3 to the
    ''' current-density codes 0 and 1.
    ''' </summary>
    Private Sub JdefDisp()
        Dim buf As String
        Dim i, j As Integer
        Dim dtNew As New DataTable

        buf = ""
        If KindElem = 0 Then buf = "［定義区分］0:Ｊ・座標軸方向、1:Ｊ・対面方向"
        If KindField = 2 Then
            Label1.Text = "電流密度・磁化区分の入力"
            If KindElem = 0 Then Label2.Text = buf & "、2:Ｍ・座標軸方向、3:Ｍ・対面方向"
            Label3.Text = "電流密度Ｊと磁化Ｍのいずれかを定義できます"
        Else
            Label1.Text = "電流密度区分の入力" : Label2.Text = buf : Label3.Text = ""
        End If
        ' Kind 0 hides every extra button, so this stage has no paste, cancel or bulk edit.
        Call ButtonDisp(0)
        dtNew.MinimumCapacity = Nmat
        dtNew.Columns.Add("材料番号", GetType(String))
        dtNew.Columns.Add("定義区分", GetType(String))
        For i = 1 To Nmat
            Dim drow As DataRow
            drow = dtNew.NewRow
            drow(0) = Str(i) : drow(1) = Str(KindJdef(i))
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    Private Sub JdefStore()
        Dim i, i1 As Integer

        For i = 1 To Nmat
            ' Val returns a Double, which is rounded into the Integer i1, so a typed 1.7 is stored
            ' as 2.
            i1 = Val(Dtx.Rows(i - 1)(1))
            KindJdef(i) = i1
        Next i
    End Sub
    ''' <summary>
    ''' Static-field material table: grid column j (1 permittivity, 2 charge density) maps to
    ''' DataMat(i, j).
    ''' </summary>
    Private Sub MDatDisp()
        Dim buf As String
        Dim i, j As Integer
        Dim dtNew As New DataTable

        Label1.Text = "静電界の材料データの入力"
        Label2.Text = "" : Label3.Text = ""
        Call ButtonDisp(1)
        dtNew.MinimumCapacity = Nmat
        dtNew.Columns.Add("材料番号", GetType(String))
        dtNew.Columns.Add("誘電率", GetType(String))
        dtNew.Columns.Add("電荷密度", GetType(String))

        For i = 1 To Nmat
            Dim drow As DataRow
            drow = dtNew.NewRow
            For j = 0 To 2
                If j = 0 Then buf = Str(i)
                If j > 0 Then buf = Str(DataMat(i, j))
                drow(j) = buf
            Next j
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Uses the same two-column layout for KindField 3, with permeability in DataMat(i, 1) and
    ''' conductivity in DataMat(i, 2). Label2 asks for conductivity 0 on materials whose current
    ''' density is entered separately.
    ''' </summary>
    Private Sub MDatDisp2()
        Dim buf As String
        Dim i, j As Integer
        Dim dtNew As New DataTable

        Label1.Text = "順定常電磁界の材料データの入力"
        buf = "電流密度は別途入力。"
        Label2.Text = buf & "  電流密度を入力する材料は、導電率を0とする。"
        Label3.Text = ""
        Call ButtonDisp(1)
        dtNew.MinimumCapacity = Nmat
        dtNew.Columns.Add("材料番号", GetType(String))
        dtNew.Columns.Add("透磁率", GetType(String))
        dtNew.Columns.Add("導電率", GetType(String))

        For i = 1 To Nmat
            Dim drow As DataRow
            drow = dtNew.NewRow
            For j = 0 To 2
                If j = 0 Then buf = Str(i)
                If j > 0 Then buf = Str(DataMat(i, j))
                drow(j) = buf
            Next j
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads grid columns 1 and 2 into DataMat for every material; MDatStore2 does the same for the
    ''' KindField 3 table.
    ''' </summary>
    Private Sub MDatStore()
        Dim inow, idat, i As Integer

        For idat = 1 To Nmat
            inow = idat - 1
            For i = 1 To 2
                DataMat(idat, i) = Val(Dtx.Rows(inow)(i))
            Next i
        Next idat
    End Sub
    Private Sub MDatStore2()
        Dim inow, idat, i As Integer

        For idat = 1 To Nmat
            inow = idat - 1
            For i = 1 To 2
                DataMat(idat, i) = Val(Dtx.Rows(inow)(i))
            Next i
        Next idat
    End Sub
    ''' <summary>
    ''' Shows the number of divisions for each material from NMdiv; Label2 says each division varies
    ''' linearly and that 0 means constant permeability. Unlike the other Disp methods, this one
    ''' does not restore the scroll position.
    ''' </summary>
    Private Sub MdivDisp()
        Dim i As Integer
        Dim dtNew As New DataTable

        Label1.Text = "材料の透磁率の物性区分数の入力"
        Label2.Text = "各区分で線形変化。透磁率一定の場合は区分数を0とする。"
        Label3.Text = ""
        Call ButtonDisp(0)
        dtNew.MinimumCapacity = Nmat
        dtNew.Columns.Add("材料番号", GetType(String))
        dtNew.Columns.Add("物性区分数", GetType(String))
        For i = 1 To Nmat
            Dim drow As DataRow
            drow = dtNew.NewRow
            drow(0) = Str(i) : drow(1) = Str(NMdiv(i))
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
    End Sub
    ''' <summary>
    ''' Reads the division counts. When the largest count exceeds NMdivMax, it enlarges the second
    ''' dimension of Rmyu and BMat so that every material can hold entries 0 to its count.
    ''' </summary>
    Private Sub MdivStore()
        Dim Ntemp(Nmat) As Integer, Nmax, i, j, i1, j1 As Integer
        Dim R0(,) As Single, B0(,) As Single

        Nmax = 0
        For i = 1 To Nmat
            Ntemp(i) = Val(Dtx.Rows(i - 1)(1))
            If Ntemp(i) > Nmax Then Nmax = Ntemp(i)
        Next i
        ' Example: NMdivMax 3 and new counts 2 and 5 give Nmax 5, so both arrays are rebuilt as
        ' (Nmat, 5) and each material's old entries 0 to NMdiv(i) are copied back.
        If Nmax > NMdivMax Then
            ReDim R0(Nmat, NMdivMax), B0(Nmat, NMdivMax)
            For i = 1 To Nmat
                ' NMdiv still holds the old counts here and is replaced only after the copy, so
                ' the copy covers exactly the entries that existed.
                j1 = NMdiv(i)
                For j = 0 To j1
                    R0(i, j) = Rmyu(i, j) : B0(i, j) = BMat(i, j)
                Next j
            Next i
            ReDim Rmyu(Nmat, Nmax), BMat(Nmat, Nmax)
            For i = 1 To Nmat
                j1 = NMdiv(i)
                For j = 0 To j1
                    Rmyu(i, j) = R0(i, j) : BMat(i, j) = B0(i, j)
                Next j
            Next i
        End If
        For i = 1 To Nmat
            NMdiv(i) = Ntemp(i)
        Next i
        ' NMdivMax takes the new largest count even when it fell, while the arrays keep their
        ' size; they are only ever enlarged here.
        NMdivMax = Nmax
    End Sub
    ''' <summary>
    ''' Pastes clipboard text into the current table, starting at the selected cell. The table is
    ''' stored first, which packs out negative rows. The grid is then snapshotted into DataBuf for
    ''' CancelTreat, the cells are written straight into the arrays, and the table is rebuilt from
    ''' them.
    ''' </summary>
    Private Sub PasteTreat()
        Dim ival() As String
        Dim buf As String
        Dim delim1 As Char()
        Dim delim2 As Char()
        Dim i, j, inow, ilen, ilen1, inum1, istart, iend, jstart, jend, iheader As Integer
        Dim ipoint, jpoint, iw As Integer
        Dim ival2() As String
        delim1 = New Char() {Chr(13)}
        ' Cells within a line split on either a tab or a comma, so both grid copies and
        ' comma-separated text fit.
        delim2 = New Char() {Chr(9), ","}

        If Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) = False Then
            MsgBox("クリップボードのデータ形式が違います！", vbOKOnly, "データエラー")
            Exit Sub
        End If
        ' Removing LF leaves CR as the only line separator, so CRLF text splits into one element
        ' per line.
        buf = Clipboard.GetText.Replace(vbLf, "") 'vbcrが1文字、vblfが1文字 
        ival = buf.Split(delim1)
        inum1 = ival.Length
        ' A final CR leaves an empty last element, which is not counted. Example: "1 tab 2 CR LF 3
        ' tab 4 CR LF" loses its LFs, splits into "1 tab 2", "3 tab 4" and an empty string, and
        ' inum1 is 2.
        If ival(inum1 - 1) = "" Then inum1 = inum1 - 1
        jstart = DataGrid1.CurrentCell.ColumnIndex
        istart = DataGrid1.CurrentCell.RowIndex
        ' In stages 4 to 7 the store below drops the rows marked -1, so the anchor moves up by
        ' those above it, and the grid is shown again from the packed arrays.
        If KStage > 3 Then
            For i = 0 To istart - 1
                If Val(Dtx.Rows(i)(1)) < 0 Then istart = istart - 1
            Next i
        End If
        Inum = istart : Jnum = jstart
        ' CancelTreat later compares KStage with KStageP - 1 to decide whether this paste's
        ' snapshot still applies.
        KStageP = KStage + 1

        ' The store runs before the snapshot. That keeps typed edits and, for stages 4 to 7,
        ' removes deleted rows before the row limit iend is set.
        Select Case KStage
            Case 0  '要素データ
                Call EDatStore()
                ' iend is the last 0-based grid row; paste lines that would fall past it are
                ' dropped.
                iend = Nelem - 1
                ' iheader is the last data column: material plus 20 nodes gives 21. For other
                ' KindElem values the grid shows the material alone, column 1.
                If KindElem = 0 Then iheader = 21 Else iheader = 1
            Case 1
                Call PDatStore()
                iend = Npoint - 1
                iheader = 3
            Case 2
                Select Case KindField
                    Case 0
                        Call MDatStore()
                    Case 3
                        Call MDatStore2()
                End Select
                iend = Nmat - 1
                iheader = 2
            Case 4  '磁気ベクトルポテンシャル拘束点
                Call BDatStore()
                ' If the store removed rows, the bound table still has the old row count, so it is
                ' rebuilt from the packed arrays before the grid is read.
                If Dtx.Rows.Count > NboundP Then Call BDatDisp()
                iend = NboundP - 1
                If KindField < 3 Then
                    ' iheader is the last data column: with Ndim 3, pairs 1 to 3 end at column 7.
                    iheader = 2 * Ndim + 1
                Else  '変数固定
                    iheader = 9 '2(Ax,Ay,Az)*2+1
                End If
            Case 5  '磁気ベクトルポテンシャル拘束面
                Call BSDatStore()
                If Dtx.Rows.Count > NboundS Then Call BSDatDisp()
                iend = NboundS - 1
                If KindField < 3 Then
                    ' This is one more than for fixed nodes because of the face column, so Ndim 3
                    ' gives column 8.
                    iheader = 2 * Ndim + 2
                Else  '変数固定
                    iheader = 10 '2(Ax,Ay,Az)*2+2
                End If
            Case 6  '流出境界面
                Call HDatStore()
                If Dtx.Rows.Count > Nflux Then Call HDatDisp()
                iend = Nflux - 1
                iheader = 3
            Case 7  '節点電荷
                Call FDatStore()
                If Dtx.Rows.Count > NelecP Then Call FDatDisp()
                iend = NelecP - 1
                iheader = 2
        End Select
        ' Columns 1 to iheader and rows 0 to iend of the grid go into the snapshot; column 0, the
        ' running number, is not kept.
        ReDim DataBuf(iheader, iend)
        For i = 0 To iend
            For j = 1 To iheader
                DataBuf(j, i) = DataGrid1(j, i).Value()
            Next j
        Next i

        Select Case KStage
            Case 0  '要素データ
                ' Line i of the clipboard goes to grid row istart + i, which is array entry inow =
                ' row + 1; the first line past the last row ends the loop.
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1

                    ival2 = ival(i).Split(delim2)
                    ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        ' Cells that land on column 0 or right of iheader are skipped. Example:
                        ' with the anchor at row 4, column 1, the line "2,7,8" sets NumMat(5) = 2,
                        ' NNelem(5, 1) = 7 and NNelem(5, 2) = 8.
                        If jpoint <= iheader And jpoint > 0 Then
                            If jpoint = 1 Then
                                NumMat(inow) = Val(ival2(j))
                            Else
                                NNelem(inow, jpoint - 1) = Val(ival2(j))
                            End If
                        End If
                    Next j
                Next i
                ' The redisplay shows the pasted values and, through Inum and Jnum, scrolls back
                ' to the anchor.
                Call EDatDisp()
            Case 1 '節点データ
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1
                    ival2 = ival(i).Split(delim2) : ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        If jpoint <= iheader And jpoint > 0 Then
                            Select Case jpoint
                                Case 1
                                    Xdata(inow) = Val(ival2(j))
                                Case 2
                                    Ydata(inow) = Val(ival2(j))
                                Case 3
                                    Zdata(inow) = Val(ival2(j))
                            End Select
                        End If
                    Next j
                Next i
                Call PDatDisp()
            Case 2  'Material Data
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1
                    ival2 = ival(i).Split(delim2) : ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        If jpoint <= iheader And jpoint > 0 Then
                            ' Grid column 1 or 2 is used directly as the second index into
                            ' DataMat.
                            DataMat(inow, jpoint) = Val(ival2(j))
                        End If
                    Next j
                Next i
                Select Case KindField
                    Case 0
                        Call MDatDisp()
                    Case 3
                        Call MDatDisp2()
                End Select
            Case 4  '磁気ベクトルポテンシャル拘束点
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1
                    ival2 = ival(i).Split(delim2) : ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        If jpoint <= iheader And jpoint > 0 Then
                            If jpoint = 1 Then
                                NrestP(inow) = Val(ival2(j))
                            Else
                                ' Columns from 2 on pair up as pair Int(col / 2), with the even
                                ' column for the constraint flag and the odd one for the value.
                                ' Example: column 5 gives pair 2 and writes VdirectP(inow, 2).
                                Dim jtemp As Integer : jtemp = jpoint
                                ' jpoint is recomputed from jstart + j at the next cell, so
                                ' reusing it here does not shift later cells.
                                jpoint = Int(jtemp / 2)
                                If jtemp Mod 2 = 0 Then
                                    JdirectP(inow, jpoint) = Val(ival2(j))
                                Else
                                    VdirectP(inow, jpoint) = Val(ival2(j))
                                End If
                            End If
                        End If
                    Next j
                Next i
                Call BDatDisp()
            Case 5  '磁気ベクトルポテンシャル拘束面
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1
                    ival2 = ival(i).Split(delim2) : ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        If jpoint <= iheader And jpoint > 0 Then
                            Select Case jpoint
                                Case 1
                                    NrestS(inow, 1) = Val(ival2(j))
                                Case 2
                                    NrestS(inow, 2) = Val(ival2(j))
                                Case Else
                                    ' Subtracting 1 first takes out the face column: column 3
                                    ' gives jtemp 2, the pair 1 constraint, and column 4 gives
                                    ' jtemp 3, the pair 1 value.
                                    Dim jtemp As Integer : jtemp = jpoint - 1
                                    jpoint = Int(jtemp / 2)
                                    If jtemp Mod 2 = 0 Then
                                        JdirectS(inow, jpoint) = Val(ival2(j))
                                    Else
                                        VdirectS(inow, jpoint) = Val(ival2(j))
                                    End If
                            End Select
                        End If
                    Next j
                Next i
                Call BSDatDisp()
            Case 6  '流出境界面
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1
                    ival2 = ival(i).Split(delim2) : ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        ' There is no iheader check here; the Select itself ignores columns
                        ' outside 1 to 3.
                        Select Case jpoint
                            Case 1
                                KsurfFlux(inow, 1) = Val(ival2(j))
                            Case 2
                                KsurfFlux(inow, 2) = Val(ival2(j))
                            Case 3
                                Pnorm(inow) = Val(ival2(j))
                        End Select
                    Next j
                Next i
                Call HDatDisp()
            Case 7 '節点電荷
                ilen = inum1 - 1
                For i = 0 To ilen
                    ipoint = istart + i
                    If ipoint > iend Then Exit For
                    inow = ipoint + 1
                    ival2 = ival(i).Split(delim2) : ilen1 = ival2.Length - 1 : iw = 0
                    For j = 0 To ilen1
                        jpoint = jstart + j
                        ' Only columns 1 and 2 are matched, and any other cells in the line are
                        ' ignored.
                        Select Case jpoint
                            Case 1
                                KelecP(inow) = Val(ival2(j))
                            Case 2
                                QelecP(inow) = Val(ival2(j))
                        End Select
                    Next j
                Next i
                Call FDatDisp()
        End Select
        ' Inum may have been lowered by the row-removal adjustment above, so the selection stays
        ' on the same logical row.
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)
    End Sub
    ''' <summary>
    ''' Node table with the node number in column 0 and X, Y and Z in columns 1 to 3; Button3 here
    ''' runs the coordinate scaling in Button3_Click.
    ''' </summary>
    Private Sub PDatDisp()
        Dim i As Integer
        Dim dtNew As New DataTable

        Label1.Text = "節点データの入力" : Label2.Text = "" : Label3.Text = ""
        Call ButtonDisp(2)
        Button3.Text = "一括定数掛算"
        dtNew.MinimumCapacity = Npoint
        dtNew.Columns.Add("節点番号", GetType(String))
        dtNew.Columns.Add("Ｘ座標", GetType(String))
        dtNew.Columns.Add("Ｙ座標", GetType(String))
        dtNew.Columns.Add("Ｚ座標", GetType(String))

        For i = 1 To Npoint
            Dim drow As DataRow
            drow = dtNew.NewRow
            drow(0) = Str(i)
            drow(1) = Str(Xdata(i))
            drow(2) = Str(Ydata(i))
            drow(3) = Str(Zdata(i))
            dtNew.Rows.Add(drow)
        Next i
        Dtx.Columns.Clear()
        Dtx = dtNew
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads columns 1 to 3 of each row into Xdata, Ydata and Zdata.
    ''' </summary>
    Private Sub PDatStore()
        Dim buf As String
        Dim i, idim As Integer

        For i = 1 To Npoint
            For idim = 1 To 3
                buf = Dtx.Rows(i - 1)(idim)
                Select Case idim
                    Case 1
                        Xdata(i) = Val(buf)
                    Case 2
                        Ydata(i) = Val(buf)
                    Case 3
                        Zdata(i) = Val(buf)
                End Select
            Next idim
        Next i
    End Sub


    ''' <summary>
    ''' Leaves the current stage: it stores the table if it was edited, advances KStage to the next
    ''' stage that has something to show, and displays that stage; when no stage is left it hands
    ''' over to another form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim k As Integer, idone As Integer, kindF As Integer

        ' Kchange is 0 right after each stage change, so an untouched table is not parsed back.
        ' Stage 2 picks its store by KindField, in the same way its table was chosen for display.
        If Kchange > 0 Then
            Select Case KStage
                Case 0
                    Call EDatStore()
                Case 1
                    Call PDatStore()
                Case 2
                    kindF = KindField
                    Select Case kindF
                        Case 0
                            Call MDatStore()
                        Case 3
                            Call MDatStore2()
                        Case Else
                            Call MdivStore()
                    End Select
                Case 3
                    Call JdefStore()
                Case 4
                    Call BDatStore()
                Case 5
                    Call BSDatStore()
                Case 6
                    Call HDatStore()
                Case 7
                    Call FDatStore()
            End Select
        End If
        ' The loop skips stage 1 when Koption(3) is 0, stage 3 unless KindField is above 1, and
        ' any of stages 4 to 7 whose row count is 0. Example: KindField 0 with NboundP 0 and
        ' NboundS 3 moves from stage 2 past 3 and 4 to 5.
        KStage = KStage + 1
        If KStage < 8 Then
            idone = 0
            Do
                Select Case KStage
                    Case 1  '節点入力
                        If Koption(3) = 0 Then
                            KStage = KStage + 1
                        Else
                            idone = 1
                        End If
                    Case 2
                        idone = 1
                    Case 3
                        If KindField > 1 Then
                            idone = 1
                        Else
                            KStage = KStage + 1
                        End If
                    Case 4  '磁気ベクトルポテンシャル以下'境界条件
                        If NboundP = 0 Then
                            KStage = KStage + 1
                        Else
                            idone = 1
                        End If
                    Case 5  '境界面上の磁気ベクトルポテンシャル
                        If NboundS = 0 Then
                            KStage = KStage + 1
                        Else
                            idone = 1
                        End If
                    Case 6  '流出境界面
                        If Nflux = 0 Then
                            KStage = KStage + 1
                        Else
                            idone = 1
                        End If
                    Case 7  '節点電荷電荷
                        ' Stage 7 always ends the loop; with no charges, KStage becomes 8 and the
                        ' form hands over.
                        If NelecP = 0 Then
                            KStage = KStage + 1
                        End If
                        idone = 1
                End Select
            Loop Until idone <> 0
        End If
        ' A new stage opens at its top-left cell with no pending change.
        Inum = 0 : Jnum = 0 : Kchange = 0
        Select Case KStage
            Case 1
                Call PDatDisp()
            Case 2
                Select Case KindField
                    Case 0
                        Call MDatDisp()
                    Case 3
                        Call MDatDisp2()
                    Case Else
                        Call MdivDisp()
                End Select
            Case 3
                Call JdefDisp()
            Case 4
                Call BDatDisp()
            Case 5
                Call BSDatDisp()
            Case 6
                Call HDatDisp()
            Case 7
                Call FDatDisp()
            ' KindField above 0 opens ElMa3DDat4 and KindField 0 opens ElMa3DDat1; this form then
            ' closes.
            Case 8
                If KindField > 0 Then
                    Dim ED4 As New ElMa3DDat4()
                    ED4.Show()
                Else
                    Dim ED1 As New ElMa3DDat1()
                    ED1.Show()
                End If
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Opens ElMa3DDat1 and closes this form without storing the current table.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim EMD As New ElMa3DDat1()
        EMD.Show()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the bulk edit for the stage: material numbers over an element range in stage 0, scaling
    ''' all coordinates in stage 1, or copying one row's settings onto a range in stages 4 to 6.
    ''' Each branch stores the table first, and the table is redisplayed at the end.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'データ関数名
        Dim buf0 As String, menu1 As String, menu2 As String, menu3 As String
        Dim msg As String, msg1 As String, msg3 As String, emsg As String
        Dim ans As String
        Dim i1, i2, inum1, inum2, inum3, inow, inext, i, k, kend, i0, kbuf As Integer
        Dim r As Single

        buf0 = ""
        emsg = "データ入力が間違っています！"
        If KStage = 0 Then  'Element
            ' Storing first keeps typed edits, because the redisplay at the end rebuilds the table
            ' from NumMat.
            Call EDatStore()
            msg1 = "次の３項目を入力します。"
            msg1 = msg1 & vbCrLf & "  1)開始要素番号   2)終了要素番号"
            msg1 = msg1 & vbCrLf & "  3)材料番号"
            msg1 = msg1 & vbCrLf & "先ず、開始要素番号を入力してください。"
            msg1 = msg1 & vbCrLf & "終了させる場合は、-1を入れてください。"
            msg1 = msg1 & vbCrLf
            msg3 = "入力された材料番号を設定しました。"
            msg3 = msg3 & vbCrLf
            inow = 0
            ' Each pass asks for a start element, an end element and a material; a valid triple is
            ' applied and the prompt repeats with a confirmation. -1, an empty answer after a
            ' setting, or a range error ends the loop and keeps the settings already made.
            Do
                If inow = 0 Then
                    msg = msg1 & vbCrLf
                Else
                    msg = msg3 & msg1
                End If
                msg = msg & vbCrLf
                Try : ans = InputBox(msg, "材料番号の一括設定")
                    ' An empty answer (including Cancel) leaves the Sub while nothing is set yet.
                    ' After a setting it ends the loop as -1 does, so the table is shown again.
                    If ans = "" And inow = 0 Then Exit Sub
                    If ans = "" Then Exit Do
                    ' Val returns 0 for text that is not a number, so such input fails the range
                    ' check below rather than raising an error.
                    i0 = Val(ans)
                Catch : Exit Do
                End Try
                If i0 < 0 Then Exit Do
                ' The ranges kept are 1 <= i0 <= Nelem, i0 <= i1 <= Nelem and 1 <= i2 <= Nmat.
                ' Example: i0 = 10, i1 = 20 and i2 = 3 set NumMat(10) through NumMat(20) to 3.
                If i0 < 1 Or i0 > Nelem Then
                    MsgBox(emsg, vbOKOnly, "データエラー") : Exit Do
                End If

                msg = "次に、終了要素番号を入力してください。"
                Try : ans = InputBox(msg, "材料番号の一括設定")
                    If ans = "" And inow = 0 Then Exit Sub
                    If ans = "" Then Exit Do
                    i1 = Val(ans)
                Catch : Exit Do
                End Try
                If i1 < i0 Or i1 > Nelem Then
                    MsgBox(emsg, vbOKOnly, "データエラー") : Exit Do
                End If
                msg = "最後に、材料番号を入力してください。"
                Try : ans = InputBox(msg, "材料番号の一括設定")
                    If ans = "" And inow = 0 Then Exit Sub
                    If ans = "" Then Exit Do
                    i2 = Val(ans)
                Catch : Exit Do
                End Try
                If i2 < 1 Or i2 > Nmat Then
                    MsgBox(emsg, vbOKOnly, "データエラー") : Exit Do
                End If
                For i = i0 To i1
                    NumMat(i) = i2
                Next i
                inow = 1
            Loop
            ' The view returns to the start element of the last range. After -1, i0 is -1, so Inum
            ' becomes -2 and is raised to 0 below.
            i1 = i0
        ElseIf KStage = 1 Then 'Point
            ' Typed coordinates are stored first, as the element branch does.
            Call PDatStore()
            msg = "座標値に一括掛算する定数値を入力してください。"
            Try : ans = InputBox(msg, "一括定数掛算")
                If ans = "" Then Exit Sub
                r = Val(ans)
            Catch : Exit Sub
            End Try
            ' An answer of 0, including any non-numeric answer, leaves without scaling. Example:
            ' an answer of 2 turns X = 1.5 into 3.
            If r = 0 Then Exit Sub
            For i = 1 To Npoint
                Xdata(i) = r * Xdata(i)
                Ydata(i) = r * Ydata(i)
                Zdata(i) = r * Zdata(i)
            Next i
            ' Inum becomes 0, so the view returns to the top.
            i1 = 1
        Else
            ' The store may pack out negative rows, so kend is the count after packing and every
            ' number entered below refers to the packed rows.
            Select Case KStage
                Case 4
                    Call BDatStore()
                    buf0 = "固定番号" : kend = NboundP
                Case 5
                    Call BSDatStore()
                    buf0 = "固定番号" : kend = NboundS
                Case 6
                    Call HDatStore()
                    buf0 = "番号" : kend = Nflux
            End Select
            msg1 = "次の３項目を入力します。"
            msg1 = msg1 & vbCrLf & "  1)コピー元の" & buf0
            msg1 = msg1 & vbCrLf & "  2)コピー先の開始" & buf0
            msg1 = msg1 & vbCrLf & "  3)コピー先の終了" & buf0
            msg1 = msg1 & vbCrLf & "先ず、コピー元の" & buf0 & "を入力してください。"
            msg1 = msg1 & vbCrLf & "終了させる場合は、-1を入れてください。"
            msg1 = msg1 & vbCrLf
            msg3 = "データをコピーしました。"
            msg3 = msg3 & vbCrLf
            inow = 0
            Do
                If inow = 0 Then
                    msg = msg1 & vbCrLf
                Else
                    msg = msg3 & msg1
                End If
                msg = msg & vbCrLf
                Try : ans = InputBox(msg, "一括コピー")
                    If ans = "" And inow = 0 Then Exit Sub
                    If ans = "" Then Exit Do
                    i0 = Val(ans)
                Catch : Exit Do
                End Try
                If i0 < 0 Then Exit Do
                msg = "次に、コピー先の開始" & buf0 & "を入力してください。"
                Try : ans = InputBox(msg, "一括コピー")
                    If ans = "" And inow = 0 Then Exit Sub
                    If ans = "" Then Exit Do
                    i1 = Val(ans)
                Catch : Exit Do
                End Try
                msg = "最後に、コピー先の終了" & buf0 & "を入力してください。"
                Try : ans = InputBox(msg, "一括コピー")
                    If ans = "" And inow = 0 Then Exit Sub
                    If ans = "" Then Exit Do
                    i2 = Val(ans)
                Catch : Exit Do
                End Try
                ' The source, destination start and destination end must each lie in 1 to kend; a
                ' failure shows the error and jumps to Aa1, leaving both loops.
                For i = 1 To 3
                    Select Case i
                        Case Is = 1
                            inum1 = i0
                        Case Is = 2
                            inum1 = i1
                        Case Is = 3
                            inum1 = i2
                    End Select
                    If inum1 < 1 Or inum1 > kend Then
                        MsgBox(emsg, vbOKOnly, "データエラー") : GoTo Aa1
                    End If
                Next i
                If i2 < i1 Then
                    MsgBox(emsg, vbOKOnly, "データエラー") : Exit Do
                End If
                ' Example: source 2 with destination 5 to 7 copies row 2 onto rows 5, 6 and 7. The
                ' node or element number in column 1 is never copied, only the constraints and, in
                ' stages 5 and 6, the face number.
                Select Case KStage
                    Case 4
                        If KindField < 3 Then kbuf = Ndim Else kbuf = 4
                        For i = i1 To i2
                            For k = 1 To kbuf
                                JdirectP(i, k) = JdirectP(i0, k)
                                VdirectP(i, k) = VdirectP(i0, k)
                            Next k
                        Next i
                    Case 5
                        If KindField < 3 Then kbuf = Ndim Else kbuf = 4
                        For i = i1 To i2
                            NrestS(i, 2) = NrestS(i0, 2)
                            For k = 1 To kbuf
                                JdirectS(i, k) = JdirectS(i0, k)
                                VdirectS(i, k) = VdirectS(i0, k)
                            Next k
                        Next i
                    Case 6
                        For i = i1 To i2
                            KsurfFlux(i, 2) = KsurfFlux(i0, 2)
                            Pnorm(i) = Pnorm(i0)
                        Next i
                End Select
                inow = 1
            Loop
        End If
Aa1:
        ' KdataChange and Kchange are set even when nothing was applied, and Kchange makes Button1
        ' store this table.
        KdataChange = 1
        Kchange = 1 : Inum = i1 - 1 : Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex
        ' kend is set only in the copy branch; in stages 0 and 1 it stays 0 and this clamp is
        ' skipped.
        If kend > 0 And Inum > kend - 1 Then Inum = kend - 1
        If Inum < 0 Then Inum = 0

        Select Case KStage
            Case 0
                Call EDatDisp()
            Case 1
                Call PDatDisp()
            Case 4
                Call BDatDisp()
            Case 5
                Call BSDatDisp()
            Case 6
                Call HDatDisp()
        End Select
    End Sub
    ''' <summary>
    ''' Opens on the first stage that applies: elements when Koption(2) is above 0, else coordinates
    ''' when Koption(3) is above 0, else the material table chosen by KindField.
    ''' </summary>
    Private Sub ElMa3DDat2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim menuInumP, menuIKindF As Integer

        If Koption(2) > 0 Then '要素
            KStage = 0
            Call EDatDisp()
        ElseIf Koption(3) > 0 Then '座標
            KStage = 1
            Call PDatDisp()
        Else
            KStage = 2
            Select Case KindField
                Case 0
                    Call MDatDisp()
                Case 3
                    Call MDatDisp2()
                Case Else
                    Call MdivDisp()
            End Select
        End If
    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        ' Ctrl+V pastes only where Button5 is enabled, that is, on tables shown with ButtonDisp 1
        ' or 2.
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            If e.KeyCode = Keys.V And Button5.Enabled Then
                Call PasteTreat()
            End If
        End If
        ' Every key press, pastes included, marks the table changed so that Button1 stores it.
        KdataChange = 1 : Kchange = 1
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        ' A click may start an in-cell edit, so it also marks the table changed.
        KdataChange = 1 : Kchange = 1
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' The grid's selected cells go out as tab-separated text, which PasteTreat splits back on
        ' tabs and line ends.
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent())
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Call PasteTreat()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Restores the snapshot from the last paste, but only if that paste was made on the stage
        ' now shown.
        Call CancelTreat()
    End Sub
    ' The grid binds with AutoSizeColumnsMode None (AllCells throws from Mono's DataGridView while
    ' binding) and sizes its columns to all cells once each binding is complete.
    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
