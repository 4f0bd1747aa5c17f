' Edits one kind of finite-element input at a time in a grid form: element material numbers, node
' constraints, face constraints, face flux values or node charges, chosen by KmouseDset (1 to 5).
' When KDrawDatMod is 0, the Load handler first runs a check method that gathers the indices of
' existing entries into KDset and Ndata. A display method then binds Dtx with one row per such
' entry plus a trailing row for a new one, and Button1 passes the edited rows back through the
' matching store method. In bulk mode a single-row table holds one set of values: Button1 adds an
' entry for every flagged node or face, or sets the material of every flagged element, and Button3
' removes entries on flagged nodes or faces. The store methods grow and shrink the shared entry
' arrays together with their counts, and every path that applies data sets KmouseDchange to 1
' before closing.
Option Explicit On

Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ElMa3DDraw2
    Inherits System.Windows.Forms.Form

#Region " 変数定義 "
    '-------------------変数定義-----------------------

    Private Ndata As Integer
    ''' <summary>
    ''' Holds 1-based indices into the current entry arrays (NrestP, NrestS, KelecP or KsurfFlux)
    ''' for the entries shown, filled by a check method. Table row j-1 always corresponds to
    ''' KDset(j) in both the display and the store method, so both must see the same KDset.
    ''' </summary>
    Dim KDset() As Integer

#End Region

    ''' <summary>
    ''' Table currently bound to DataGrid1. Each display method replaces it, and the store methods
    ''' read the user's edits back from it by row and column position, so a store method must run
    ''' against the table its own display method built.
    ''' </summary>
    Dim Dtx As New DataTable

#Region " データ出力など "

#Region " BDatDisp:境界条件入力のデータ出力"

    ''' <summary>
    ''' Builds the node-constraint table for the entries listed in KDset. Column 0 holds the entry
    ''' index, column 1 the node number, and each following pair a constraint flag and a value for
    ''' one component. The last row carries index NboundP + 1 and zeros, and BDatStore treats a
    ''' positive node number typed there as a new entry. Must run after BsetCheck so that Ndata and
    ''' KDset describe the current NrestP.
    ''' </summary>
    Private Sub BDatDisp()

        Dim Mat As String
        Dim DtCs As New DataTable
        Dim KD, j, Jpoint, JJ As Integer

        '-----------------------------------------
        '箇条書きの見出しを作成する
        '-----------------------------------------
        Mat = ""
        Dim Nd As Integer
        ' KindField 3 always uses four components, matching the four column pairs added below for
        ' that case; the other kinds use Ndim.
        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If
        Dim DtRow As DataRow

        Select Case KindField
            Case 0
                Label1.Text = "電位固定･非固定の節点の入力"
                Mat = ""
            Case 1
                Label1.Text = "磁位固定･非固定の節点の入力"
                Mat = ""
            Case 2
                Label1.Text = "Ａ固定･非固定の節点の入力"
                Mat = "Ａ：磁気ベクトルポテンシャル"
            Case 3
                Label1.Text = "変数固定･非固定の節点の入力"
                Mat = "Ａ：磁気ベクトルポテンシャル"

        End Select
        Label2.Text = Mat + "   ［拘束区分］0:非固定、1:固定"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True

        '-----------------------------------------
        ' データのセット
        '-----------------------------------------

        ' 境界条件データ用データテーブルの定義
        DtCs.MinimumCapacity = Ndata + 1
        ' Column positions are fixed: the store method reads index 1 for the node and 2*JJ, 2*JJ+1
        ' for component JJ, so the order of these Columns.Add calls must not change.
        DtCs.Columns.Add("固定番号", GetType(String))
        DtCs.Columns.Add("節点番号", GetType(String))

        Select Case KindField
            Case 0
                DtCs.Columns.Add("電位拘束", GetType(String))
                DtCs.Columns.Add("電位値", GetType(String))
            Case 1
                DtCs.Columns.Add("磁位拘束", GetType(String))
                DtCs.Columns.Add("磁位値", GetType(String))
            Case Else
                DtCs.Columns.Add("Ａx拘束", GetType(String))
                DtCs.Columns.Add("Ａx値", GetType(String))
                DtCs.Columns.Add("Ａy拘束", GetType(String))
                DtCs.Columns.Add("Ａy値", GetType(String))
                DtCs.Columns.Add("Ａz拘束", GetType(String))
                DtCs.Columns.Add("Ａz値", GetType(String))
                ' Only KindField 3 adds this fourth pair, which lines up with Nd = 4 for that
                ' kind.
                If KindField = 3 Then
                    DtCs.Columns.Add("電位拘束", GetType(String))
                    DtCs.Columns.Add("電位値", GetType(String))
                End If
        End Select

        ' データテーブルに値を設定
        If Ndata > 0 Then
            For j = 1 To Ndata
                DtRow = DtCs.NewRow

                ' Jpoint is an index into NrestP, JdirectP and VdirectP, not a node number;
                ' BDatStore maps row j-1 back to the same KDset(j).
                Jpoint = KDset(j)
                ' 拘束点の節点番号の設定

                DtRow(0) = Str(Jpoint)
                DtRow(1) = Str(NrestP(Jpoint))

                ' Component JJ occupies columns 2*JJ and 2*JJ+1. For example, with Nd = 3 the
                ' pairs are 2-3, 4-5 and 6-7, so the columns added above must provide at least Nd
                ' pairs.
                For JJ = 1 To Nd
                    KD = 2 * JJ
                    DtRow(KD) = Str(JdirectP(Jpoint, JJ))
                    DtRow(KD + 1) = Str(VdirectP(Jpoint, JJ))
                Next JJ

                DtCs.Rows.Add(DtRow)

            Next j
        End If

        DtRow = DtCs.NewRow
        ' The new-entry row shows the index the entry would get if appended after the NboundP
        ' existing ones.
        Jpoint = NboundP + 1

        DtRow(0) = Str(Jpoint)
        DtRow(1) = Str(0)

        For JJ = 1 To Nd
            KD = 2 * JJ
            DtRow(KD) = Str(0)
            DtRow(KD + 1) = Str(0)
        Next JJ

        DtCs.Rows.Add(DtRow)

        ' Replacing Dtx rebinds the grid; BDatStore later reads Dtx row Ndata as this trailing
        ' row.
        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " BDatDispS:境界条件入力　一括削除用"

    ''' <summary>
    ''' Builds a one-row table of zeros for bulk node constraints with only flag/value column pairs.
    ''' There are no index or node columns, so component JJ sits at columns 2*(JJ-1) and 2*(JJ-1)+1,
    ''' the layout that BDatStoreS and BSDatStoreS read. The Load handler sets Label1 and Label2
    ''' before calling it.
    ''' </summary>
    Private Sub BDatDispS()

        '-----------------------------------------
        ' 変数の定義
        '-----------------------------------------
        Dim DtCs As New DataTable
        Dim JJ, Nd As Integer

        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If

        '-----------------------------------------
        '箇条書きの見出しを作成する
        '-----------------------------------------
        Dim DtRow As DataRow

        Label3.Text = ""
        Label4.Visible = False

        ' ---------------------------------------
        ' データのセット
        ' ---------------------------------------

        ' 完了行のみの境界条件データ用データテーブル作成
        DtCs.MinimumCapacity = 1
        Select Case KindField
            Case 0
                DtCs.Columns.Add("電位拘束", GetType(String))
                DtCs.Columns.Add("電位値", GetType(String))
            Case 1
                DtCs.Columns.Add("磁位拘束", GetType(String))
                DtCs.Columns.Add("磁位値", GetType(String))
            Case Else
                DtCs.Columns.Add("Ａx拘束", GetType(String))
                DtCs.Columns.Add("Ａx値", GetType(String))
                DtCs.Columns.Add("Ａy拘束", GetType(String))
                DtCs.Columns.Add("Ａy値", GetType(String))
                DtCs.Columns.Add("Ａz拘束", GetType(String))
                DtCs.Columns.Add("Ａz値", GetType(String))
                If KindField = 3 Then
                    DtCs.Columns.Add("電位拘束", GetType(String))
                    DtCs.Columns.Add("電位値", GetType(String))
                End If
        End Select

        ' データテーブルに値を設定
        DtRow = DtCs.NewRow

        ' NJ runs from 0 to 2*Nd-1, filling every flag and value cell; for Nd = 4 that is cells 0
        ' through 7.
        For JJ = 1 To 2 * Nd
            Dim NJ As Integer = JJ - 1
            DtRow(NJ) = Str(0)
        Next JJ

        DtCs.Rows.Add(DtRow)
        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " BDatStore:境界条件設定データの記憶"

    ''' <summary>
    ''' Writes the edited rows back into the node-constraint arrays, appends the trailing row as a
    ''' new entry when its node number is positive, then removes every entry whose node number is
    ''' negative. Reads Dtx by position, so it relies on the table BDatDisp built and on Ndata and
    ''' KDset from BsetCheck being unchanged since.
    ''' </summary>
    Private Sub BDatStore()

        Dim i, j, k, Jpoint, JJ, Nd As Integer


        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If

        If Ndata > 0 Then
            For i = 1 To Ndata
                j = i - 1
                Jpoint = KDset(i)

                ' Val returns 0 for text it cannot parse, so a blank cell becomes 0 instead of
                ' raising an error. Typing -1 marks the entry for removal by the compaction below.
                NrestP(Jpoint) = Val(Dtx.Rows(j)(1))
                For JJ = 1 To Nd
                    k = 2 * JJ
                    JdirectP(Jpoint, JJ) = Val(Dtx.Rows(j)(k))
                    VdirectP(Jpoint, JJ) = Val(Dtx.Rows(j)(k + 1))
                Next JJ
            Next i
        End If

        ' Row Ndata is the trailing new-entry row, because rows 0 to Ndata-1 map to KDset(1) to
        ' KDset(Ndata). A node number of 0 or less leaves that row unused.
        Jpoint = Val(Dtx.Rows(Ndata)(1))

        If Jpoint > 0 Then

            ' ReDim without Preserve discards the arrays' contents, so they are copied to these
            ' temporaries first and restored after resizing. ReDim Preserve can only change the
            ' last dimension, and here the first one grows.
            Dim IPN(NboundP), JPND(NboundP, 4) As Integer
            Dim PDVAL(NboundP, 4) As Single


            For i = 1 To NboundP
                IPN(i) = NrestP(i)
                For JJ = 1 To Nd
                    JPND(i, JJ) = JdirectP(i, JJ)
                    PDVAL(i, JJ) = VdirectP(i, JJ)
                Next JJ
            Next i

            k = NboundP + 1
            ' The second dimension is fixed at 4 whatever Nd is. Only components 1 to Nd are
            ' copied back, so any higher component comes back as zero.
            ReDim NrestP(k), JdirectP(k, 4), VdirectP(k, 4)

            For i = 1 To NboundP
                NrestP(i) = IPN(i)
                For JJ = 1 To Nd
                    JdirectP(i, JJ) = JPND(i, JJ)
                    VdirectP(i, JJ) = PDVAL(i, JJ)
                Next JJ
            Next i

            NrestP(k) = Jpoint
            For JJ = 1 To Nd
                j = 2 * JJ
                JdirectP(k, JJ) = Val(Dtx.Rows(Ndata)(j))
                VdirectP(k, JJ) = Val(Dtx.Rows(Ndata)(j + 1))
            Next JJ

            ' NboundPb is kept equal to NboundP after every change made in these methods.
            NboundP = k
            NboundPb = NboundP

        End If

        ' Counts the entries to keep: a node number of 0 or more survives and only negative ones
        ' are dropped. For example, with NboundP = 4 and entry 2 set to -1, j becomes 3 and
        ' entries 1, 3, 4 become 1, 2, 3.
        j = 0
        For i = 1 To NboundP
            If NrestP(i) >= 0 Then j = j + 1
        Next i

        If j < NboundP Then

            Dim IPN(NboundP), JPND(NboundP, 4) As Integer
            Dim PDVAL(NboundP, 4) As Single

            For i = 1 To NboundP
                IPN(i) = NrestP(i)
                For JJ = 1 To Nd
                    JPND(i, JJ) = JdirectP(i, JJ)
                    PDVAL(i, JJ) = VdirectP(i, JJ)
                Next JJ
            Next i

            ' The arrays are sized to the surviving count and refilled in their original order
            ' from the temporaries.
            ReDim NrestP(j), JdirectP(j, 4), VdirectP(j, 4)
            j = 0

            For i = 1 To NboundP
                If IPN(i) >= 0 Then
                    j = j + 1
                    NrestP(j) = IPN(i)
                    For JJ = 1 To Nd
                        JdirectP(j, JJ) = JPND(i, JJ)
                        VdirectP(j, JJ) = PDVAL(i, JJ)
                    Next JJ
                End If
            Next i
            NboundP = j
            NboundPb = NboundP
        End If


    End Sub

#End Region

#Region " BDatStoreS:境界条件設定データの記憶 一括削除　"

    ''' <summary>
    ''' Bulk node-constraint update driven by the KAppPoint flags over nodes 1 to Npoint. With kind
    ''' 0 it reads one set of flags and values from row 0 and appends an entry carrying them for
    ''' every node whose flag is positive. Any other kind removes all entries whose node is flagged.
    ''' </summary>
    Private Sub BDatStoreS(ByVal kind As Integer)

        Dim i, j, k, JJ, NcheckS, Nd As Integer
        Dim JP1(4) As Integer
        Dim PV1(4) As Single

        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If


        If kind = 0 Then

            ' Row 0 uses the layout from BDatDispS: component JJ is at columns 2*(JJ-1) and
            ' 2*(JJ-1)+1, so component 2 is at columns 2 and 3.
            For JJ = 1 To Nd
                j = 2 * (JJ - 1)
                JP1(JJ) = Val(Dtx.Rows(0)(j))
                PV1(JJ) = Val(Dtx.Rows(0)(j + 1))
            Next JJ

            ' This first pass only counts flagged nodes so the arrays can be sized once; k ends as
            ' NboundP plus that count.
            k = NboundP
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    k = k + 1
                End If
            Next i

            Dim IPN(NboundP), JPND(NboundP, 4) As Integer
            Dim PDVAL(NboundP, 4) As Single

            For i = 1 To NboundP
                IPN(i) = NrestP(i)
                For JJ = 1 To Nd
                    JPND(i, JJ) = JdirectP(i, JJ)
                    PDVAL(i, JJ) = VdirectP(i, JJ)
                Next JJ
            Next i

            ReDim NrestP(k), JdirectP(k, 4), VdirectP(k, 4)

            For i = 1 To NboundP
                NrestP(i) = IPN(i)
                For JJ = 1 To Nd
                    JdirectP(i, JJ) = JPND(i, JJ)
                    VdirectP(i, JJ) = PDVAL(i, JJ)
                Next JJ
            Next i

            ' The second pass appends in node order without looking for entries already on the
            ' same node.
            k = NboundP
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    k = k + 1
                    NrestP(k) = i
                    For JJ = 1 To Nd
                        JdirectP(k, JJ) = JP1(JJ)
                        VdirectP(k, JJ) = PV1(JJ)
                    Next JJ
                End If
            Next i

            NboundP = k
            NboundPb = NboundP

            ' BDatDupCheck runs on the enlarged list; its NcheckS result is not read here.
            Call BDatDupCheck(NcheckS)

        Else
            '境界条件チェック
            For i = 1 To Npoint
                ' Marks each entry on a flagged node by setting its node number to 0; if one node
                ' has several entries, all of them are marked.
                If KAppPoint(i) > 0 Then
                    For k = 1 To NboundP
                        If i = NrestP(k) Then
                            NrestP(k) = 0
                        End If
                    Next k
                End If
            Next i

            ' In-place compaction keeps only positive node numbers, so entries that already held 0
            ' are dropped too. Because j never exceeds k, no kept entry is overwritten before it
            ' is read. The arrays keep their old size and only the counts shrink.
            j = 0
            For k = 1 To NboundP

                If NrestP(k) > 0 Then
                    j = j + 1
                    NrestP(j) = NrestP(k)
                    For JJ = 1 To Nd
                        JdirectP(j, JJ) = JdirectP(k, JJ)
                        VdirectP(j, JJ) = VdirectP(k, JJ)
                    Next JJ
                End If
            Next k

            NboundP = j
            NboundPb = j

        End If

    End Sub

#End Region

#Region " BSDatDisp:面境界条件入力のデータ出力"

    ''' <summary>
    ''' Face-constraint counterpart of BDatDisp: each row shows the entry index, element number and
    ''' face number, then flag/value pairs starting at column 3. It expects BSsetCheck to have run,
    ''' which lists at most one entry, and adds a trailing row with index NboundS + 1 for a new
    ''' face.
    ''' </summary>
    Private Sub BSDatDisp()

        Dim Mat As String
        Dim DtCs As New DataTable
        Dim KD, j, Jpoint, JJ, Nd As Integer

        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If

        '-----------------------------------------
        '箇条書きの見出しを作成する
        '-----------------------------------------
        Mat = ""
        Dim DtRow As DataRow

        Select Case KindField
            Case 0
                Label1.Text = "電位固定･非固定の面の入力"
                Mat = ""
            Case 1
                Label1.Text = "磁位固定･非固定の面の入力"
                Mat = ""
            Case 2
                Label1.Text = "Ａ固定･非固定の面の入力"
                Mat = "Ａ：磁気ベクトルポテンシャル"
            Case 3
                Label1.Text = "変数固定･非固定の面の入力"
                Mat = "Ａ：磁気ベクトルポテンシャル"
        End Select
        Label2.Text = Mat + "   ［拘束区分］0:非固定、1:固定"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"

        '-----------------------------------------
        ' データのセット
        '-----------------------------------------

        ' 面境界条件データ用データテーブルの定義
        DtCs.MinimumCapacity = Ndata + 1
        DtCs.Columns.Add("固定番号", GetType(String))
        DtCs.Columns.Add("要素番号", GetType(String))
        DtCs.Columns.Add("面番号", GetType(String))

        Select Case KindField
            Case 0
                DtCs.Columns.Add("電位拘束", GetType(String))
                DtCs.Columns.Add("電位値", GetType(String))
            Case 1
                DtCs.Columns.Add("磁位拘束", GetType(String))
                DtCs.Columns.Add("磁位値", GetType(String))
            Case Else
                DtCs.Columns.Add("Ａx拘束", GetType(String))
                DtCs.Columns.Add("Ａx値", GetType(String))
                DtCs.Columns.Add("Ａy拘束", GetType(String))
                DtCs.Columns.Add("Ａy値", GetType(String))
                DtCs.Columns.Add("Ａz拘束", GetType(String))
                DtCs.Columns.Add("Ａz値", GetType(String))
                If KindField = 3 Then
                    DtCs.Columns.Add("電位拘束", GetType(String))
                    DtCs.Columns.Add("電位値", GetType(String))
                End If
        End Select

        ' データテーブルに値を設定
        If Ndata > 0 Then
            For j = 1 To Ndata
                DtRow = DtCs.NewRow

                Jpoint = KDset(j)
                ' 拘束面の要素番号・面番号の設定

                DtRow(0) = Str(Jpoint)
                DtRow(1) = Str(NrestS(Jpoint, 1))
                DtRow(2) = Str(NrestS(Jpoint, 2))

                For JJ = 1 To Nd
                    ' Component JJ uses columns 2*JJ+1 and 2*JJ+2, one further right than in
                    ' BDatDisp because of the face column; for JJ = 1 that is columns 3 and 4.
                    KD = 2 * JJ + 1
                    DtRow(KD) = Str(JdirectS(Jpoint, JJ))
                    DtRow(KD + 1) = Str(VdirectS(Jpoint, JJ))
                Next JJ

                DtCs.Rows.Add(DtRow)

            Next j
        End If

        DtRow = DtCs.NewRow
        Jpoint = NboundS + 1

        DtRow(0) = Str(Jpoint)
        DtRow(1) = Str(0)
        DtRow(2) = Str(0)

        For JJ = 1 To Nd
            KD = 2 * JJ + 1
            DtRow(KD) = Str(0)
            DtRow(KD + 1) = Str(0)
        Next JJ

        DtCs.Rows.Add(DtRow)

        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " BSDatStore:面境界条件設定データの記憶"

    ''' <summary>
    ''' Follows the same write-back, append and compaction sequence as BDatStore, applied to NrestS,
    ''' JdirectS and VdirectS. The key is the element number in column 1 and the face number in
    ''' column 2. An element number below 0 removes the entry, and the trailing row is appended only
    ''' when its element number is positive.
    ''' </summary>
    Private Sub BSDatStore()

        Dim i, j, k, Jpoint, JJ, Nd As Integer

        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If

        If Ndata > 0 Then
            For i = 1 To Ndata
                j = i - 1
                Jpoint = KDset(i)

                NrestS(Jpoint, 1) = Val(Dtx.Rows(j)(1))
                NrestS(Jpoint, 2) = Val(Dtx.Rows(j)(2))
                For JJ = 1 To Nd
                    k = 2 * JJ + 1
                    JdirectS(Jpoint, JJ) = Val(Dtx.Rows(j)(k))
                    VdirectS(Jpoint, JJ) = Val(Dtx.Rows(j)(k + 1))
                Next JJ
            Next i
        End If

        ' Only the element number decides whether the trailing row is used; its face number is
        ' taken as typed, including 0.
        Jpoint = Val(Dtx.Rows(Ndata)(1))

        If Jpoint > 0 Then

            ' The entries are kept in temporaries because the ReDim below clears all three arrays.
            Dim IPN(NboundS, 2), JPND(NboundS, 4) As Integer
            Dim PDVAL(NboundS, 4) As Single

            For i = 1 To NboundS
                IPN(i, 1) = NrestS(i, 1)
                IPN(i, 2) = NrestS(i, 2)
                For JJ = 1 To Nd
                    JPND(i, JJ) = JdirectS(i, JJ)
                    PDVAL(i, JJ) = VdirectS(i, JJ)
                Next JJ
            Next i

            k = NboundS + 1
            ReDim NrestS(k, 2), JdirectS(k, 4), VdirectS(k, 4)

            For i = 1 To NboundS
                NrestS(i, 1) = IPN(i, 1)
                NrestS(i, 2) = IPN(i, 2)
                For JJ = 1 To Nd
                    JdirectS(i, JJ) = JPND(i, JJ)
                    VdirectS(i, JJ) = PDVAL(i, JJ)
                Next JJ
            Next i

            NrestS(k, 1) = Jpoint
            NrestS(k, 2) = Val(Dtx.Rows(Ndata)(2))
            For JJ = 1 To Nd
                j = 2 * JJ + 1
                JdirectS(k, JJ) = Val(Dtx.Rows(Ndata)(j))
                VdirectS(k, JJ) = Val(Dtx.Rows(Ndata)(j + 1))
            Next JJ

            NboundS = k
            NboundSb = NboundS

        End If

        ' 面境界条件データの整理
        k = 0
        ' The survival rule is the same as for nodes: an element number of 0 or more is kept.
        For i = 1 To NboundS
            If NrestS(i, 1) >= 0 Then k = k + 1
        Next i

        If k < NboundS Then

            Dim IPN(NboundS, 2), JPND(NboundS, 4) As Integer
            Dim PDVAL(NboundS, 4) As Single

            For i = 1 To NboundS
                IPN(i, 1) = NrestS(i, 1)
                IPN(i, 2) = NrestS(i, 2)
                For JJ = 1 To Nd
                    JPND(i, JJ) = JdirectS(i, JJ)
                    PDVAL(i, JJ) = VdirectS(i, JJ)
                Next JJ
            Next i

            ReDim NrestS(k, 2), JdirectS(k, 4), VdirectS(k, 4)
            k = 0

            For i = 1 To NboundS
                If IPN(i, 1) >= 0 Then
                    k = k + 1
                    NrestS(k, 1) = IPN(i, 1)
                    NrestS(k, 2) = IPN(i, 2)
                    For JJ = 1 To Nd
                        JdirectS(k, JJ) = JPND(i, JJ)
                        VdirectS(k, JJ) = PDVAL(i, JJ)
                    Next JJ
                End If
            Next i
            NboundS = k
            NboundSb = NboundS
        End If

    End Sub

#End Region

#Region " BSDatStoreS:面境界条件設定データの記憶 一括削除"

    ''' <summary>
    ''' Bulk face-constraint update using the KAppSide(element, face) flags. Kind 0 appends one
    ''' entry with the row-0 values for every flagged face and then calls BSDatDupCheck. Any other
    ''' kind removes entries whose element and face both match a flagged pair.
    ''' </summary>
    Private Sub BSDatStoreS(ByVal kind As Integer)

        Dim i, j, k, ks, JJ, JelemD, JsideD, NcheckS, Nd As Integer
        Dim JP1(4) As Integer
        Dim PV1(4) As Single

        ' Six faces per element are scanned only when KindElem is 0. For any other KindElem, ks
        ' stays 0, so no face is counted, appended or removed.
        If KindElem = 0 Then
            ks = 6
        End If

        If KindField < 3 Then
            Nd = Ndim
        Else
            Nd = 4
        End If

        If kind = 0 Then

            For k = 1 To Nd
                JJ = 2 * (k - 1)
                ' Row 0 has the BDatDispS layout, which the Load handler also uses for this mode,
                ' so the columns start at 0 here instead of at 3.
                JP1(k) = Val(Dtx.Rows(0)(JJ))
                PV1(k) = Val(Dtx.Rows(0)(JJ + 1))
            Next k

            ' This counting pass sizes the arrays once; j ends as NboundS plus the number of
            ' flagged faces.
            j = NboundS
            For i = 1 To Nelem
                For k = 1 To ks
                    If KAppSide(i, k) > 0 Then
                        j = j + 1
                    End If
                Next k
            Next i

            Dim IPN(NboundS, 2), JPND(NboundS, 4) As Integer
            Dim PDVAL(NboundS, 4) As Single

            For i = 1 To NboundS
                IPN(i, 1) = NrestS(i, 1)
                IPN(i, 2) = NrestS(i, 2)
                For k = 1 To Nd
                    JPND(i, k) = JdirectS(i, k)
                    PDVAL(i, k) = VdirectS(i, k)
                Next k
            Next i

            ReDim NrestS(j, 2), JdirectS(j, 4), VdirectS(j, 4)

            For i = 1 To NboundS
                NrestS(i, 1) = IPN(i, 1)
                NrestS(i, 2) = IPN(i, 2)
                For k = 1 To Nd
                    JdirectS(i, k) = JPND(i, k)
                    VdirectS(i, k) = PDVAL(i, k)
                Next k
            Next i

            ' 設定データの追加
            j = NboundS
            ' Faces are appended element by element, and faces 1 to ks within each element, all
            ' with the same flags and values.
            For i = 1 To Nelem
                For k = 1 To ks
                    If KAppSide(i, k) > 0 Then
                        j = j + 1
                        NrestS(j, 1) = i
                        NrestS(j, 2) = k
                        For JJ = 1 To Nd
                            JdirectS(j, JJ) = JP1(JJ)
                            VdirectS(j, JJ) = PV1(JJ)
                        Next JJ
                    End If
                Next k
            Next i

            NboundS = j
            NboundSb = NboundS

            Call BSDatDupCheck(NcheckS)

        Else
            '境界条件チェック
            For i = 1 To Nelem
                For k = 1 To ks
                    If KAppSide(i, k) > 0 Then
                        For j = 1 To NboundS
                            JelemD = NrestS(j, 1)
                            JsideD = NrestS(j, 2)
                            ' Both element and face must match. Setting the element number to 0
                            ' marks the entry, and the compaction below drops it because it keeps
                            ' only positive element numbers.
                            If JelemD = i And JsideD = k Then
                                NrestS(j, 1) = 0
                            End If
                        Next j
                    End If
                Next k
            Next i

            j = 0
            For i = 1 To NboundS
                If NrestS(i, 1) > 0 Then
                    j = j + 1
                    NrestS(j, 1) = NrestS(i, 1)
                    NrestS(j, 2) = NrestS(i, 2)
                    For JJ = 1 To Nd
                        JdirectS(j, JJ) = JdirectS(i, JJ)
                        VdirectS(j, JJ) = VdirectS(i, JJ)
                    Next JJ
                End If
            Next i

            NboundS = j
            NboundSb = j

        End If

    End Sub

#End Region

#End Region
       

#Region " 境界条件のチェック "

#Region " BsetCheck:境界条件のチェック"

    ''' <summary>
    ''' Collects into KDset the constraint entries whose node lies on the selected face (KmouseElem,
    ''' KmouseSurf) and sets Ndata to their count. It makes two passes, one to count so that KDset
    ''' can be sized and one to fill it, and both must test the same condition for the fill to match
    ''' the size.
    ''' </summary>
    Private Sub BsetCheck()

        ' 変数定義
        Dim i, j, KDbcon, Nface As Integer

        ' ----------------------------------------
        '  設定データ数のカウント。
        ' ----------------------------------------

        ' ４角形の定義（面のみ）
        If KindElem = 0 Then
            ' Eight KsurfPoint slots are compared only when KindElem is 0, after SurfaceSet has
            ' run. Otherwise Nface stays 0, no entry matches and Ndata becomes 0.
            Nface = 8
            ' 選択要素の面節点の4点のセット
            Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)
        End If

        KDbcon = 0
        If NboundP > 0 Then
            For i = 1 To NboundP
                For j = 1 To Nface
                    ' Exit For counts an entry once even if its node appears in several KsurfPoint
                    ' slots.
                    If KsurfPoint(j) = NrestP(i) Then
                        KDbcon = KDbcon + 1
                        Exit For
                    End If
                Next j
            Next i
        End If

        Ndata = KDbcon

        ' ----------------------------------------
        '  KDsetへのデータ設定
        ' ----------------------------------------

        If Ndata > 0 Then
            ReDim KDset(Ndata)
            KDbcon = 0
            For i = 1 To NboundP
                For j = 1 To Nface
                    If KsurfPoint(j) = NrestP(i) Then
                        KDbcon = KDbcon + 1
                        ' KDset stores the entry index i, not the node number, so BDatDisp and
                        ' BDatStore address the arrays directly.
                        KDset(KDbcon) = i
                        Exit For
                    End If
                Next j
            Next i
        End If

    End Sub

#End Region

#Region "BSsetCheck：境界条件　一括削除用"

    ''' <summary>
    ''' Finds the first face-constraint entry whose element and face equal the selected ones. Ndata
    ''' becomes 1 with KDset(1) holding that entry's index, or 0 when none matches, so at most one
    ''' existing entry is edited even if several match.
    ''' </summary>
    Private Sub BSsetCheck()

        ' 変数定義
        Dim i, KDbcon, KDB As Integer

        ' ----------------------------------------
        '  設定データ数のカウント。
        ' -----------------------------------------
        KDbcon = 0
        KDB = 0
        If NboundS > 0 Then
            For i = 1 To NboundS
                If NrestS(i, 1) = KmouseElem And NrestS(i, 2) = KmouseSurf Then
                    KDbcon = 1
                    KDB = i
                    Exit For
                End If
            Next i
        End If
        Ndata = KDbcon

        ' ----------------------------------------
        '  KDsetへのデータ設定
        ' ----------------------------------------
        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = KDB

        End If

    End Sub

#End Region

#End Region

#Region " EDatDisp:要素データ"

    ''' <summary>
    ''' Shows one row for the selected element KmouseElem with its number and its material number.
    ''' </summary>
    Private Sub EDatDisp()
        '非線形設定
        Dim Dt As String
        Dim i, j, kn As Integer

        Dim DtCs As New DataTable


        '-----------------------------------------
        '箇条書きの見出しを作成する
        '-----------------------------------------
        Dt = ""
        Label1.Text = "要素データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False

        ' ----------------------------------------
        '  データのセット
        ' ----------------------------------------

        ' ヘッダーの設定
        DtCs.MinimumCapacity = Nelem
        DtCs.Columns.Add("要素番号", GetType(String))
        DtCs.Columns.Add("材料番号", GetType(String))

        Dim DtRow As DataRow = DtCs.NewRow

        ' 要素データの設定

        i = KmouseElem
        For j = 0 To 1
            Select Case j
                Case 0
                    Dt = Str(i)
                Case 1

                    kn = NumMat(i)
                    ' A stored material of 0 is shown as 1; NumMat itself is unchanged until
                    ' EDatStore, which then writes back whatever the cell holds.
                    If kn = 0 Then kn = 1
                    Dt = Str(kn)

            End Select
            DtRow(j) = Dt
        Next j

        DtCs.Rows.Add(DtRow)
        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " EDatDispS:要素データ　一括変更用"

    Private Sub EDatDispS()

        Dim DtCs As New DataTable

        Label1.Text = "要素の材料番号の入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False

        ' ---------------------------------------
        '  データのセット
        ' ---------------------------------------

        ' ヘッダーの設定

        DtCs.MinimumCapacity = 1
        DtCs.Columns.Add("材料番号", GetType(String))
        Dim DtRow As DataRow = DtCs.NewRow
        DtRow(0) = Str(0)

        DtCs.Rows.Add(DtRow)
        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " EDatStore:要素データ記憶"

    ''' <summary>
    ''' Stores the material number typed in column 1 for the selected element, with no check for 0.
    ''' When the number exceeds Nmat, MDatSet2 is called with the old and new counts before Nmat is
    ''' raised. For example, Nmat = 2 and input 5 calls MDatSet2(2, 5) and leaves Nmat = 5.
    ''' </summary>
    Private Sub EDatStore()

        Dim i, NMs As Integer

        i = KmouseElem

        NumMat(i) = Val(Dtx.Rows(0)(1))

        If NumMat(i) > Nmat Then
            NMs = NumMat(i)
            Call MDatSet2(Nmat, NMs)
            Nmat = NMs
        End If

    End Sub

#End Region

#Region " EDatStoreS:要素データ記憶  一括変更用"

    ''' <summary>
    ''' Applies one material number to every element whose KdrawElem flag is positive, then restores
    ''' each KdrawElem from KdrawElemOld. kh is 0 on success and -1 when the number is 0, which
    ''' includes blank or non-numeric input since Val returns 0; Button1 then keeps the form open.
    ''' </summary>
    Private Sub EDatStoreS(ByRef kh As Integer)

        Dim i, NMs As Integer

        NMs = Val(Dtx.Rows(0)(0))

        kh = 0
        If NMs = 0 Then
            MsgBox("材料番号が間違っています！", , "入力エラー")
            kh = -1
            ' Leaving early skips the KdrawElem restore, so the flags stay as they were, either
            ' for another attempt or for Button2 to restore.
            Exit Sub
        End If

        For i = 1 To Nelem
            If KdrawElem(i) > 0 Then
                NumMat(i) = NMs
            End If
            ' The restore runs for every element, flagged or not, after that element's flag has
            ' been read in the same iteration.
            KdrawElem(i) = KdrawElemOld(i)
        Next i

        If NMs > Nmat Then
            Call MDatSet2(Nmat, NMs)
            Nmat = NMs
        End If
    End Sub

#End Region

#Region " FDatDisp:電荷データ"

    ''' <summary>
    ''' Builds the node-charge table for the entries in KDset: index, node number and charge, plus a
    ''' trailing row with index NelecP + 1. Expects FSetCheck to have filled KDset and Ndata.
    ''' </summary>
    Private Sub FDatDisp()

        Dim j, kn As Integer

        Dim DtCs As New DataTable

        Label1.Text = "節点電荷の入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"

        ' ----------------------------------------
        '  データのセット
        ' ----------------------------------------

        ' ヘッダーの設定

        DtCs.MinimumCapacity = Ndata + 1
        DtCs.Columns.Add("負荷番号", GetType(String))
        DtCs.Columns.Add("節点番号", GetType(String))
        DtCs.Columns.Add("電荷", GetType(String))

        ' データテーブルに値を設定

        If Ndata > 0 Then
            For j = 1 To Ndata
                Dim DtRow As DataRow = DtCs.NewRow

                kn = KDset(j)
                ' 電荷点の節点番号の設定

                DtRow(0) = Str(kn)
                DtRow(1) = KelecP(kn)
                DtRow(2) = QelecP(kn)

                DtCs.Rows.Add(DtRow)
            Next j
        End If

        Dim DtRow2 As DataRow = DtCs.NewRow
        kn = NelecP + 1

        ' 電荷点の節点番号の設定

        DtRow2(0) = Str(kn)
        DtRow2(1) = Str(0)
        DtRow2(2) = Str(0)

        DtCs.Rows.Add(DtRow2)

        Dtx = DtCs
        DataGrid1.DataSource = Dtx
    End Sub

#End Region

#Region " FDatDispS:電荷データ　一括変更用"

    ''' <summary>
    ''' Builds a one-cell table for a bulk charge value; FDatStoreS reads it from row 0, column 0.
    ''' </summary>
    Private Sub FDatDispS()

        Dim DtCs As New DataTable

        Label1.Text = "節点電荷の入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False
        ' ----------------------------------------
        '  データのセット
        ' ----------------------------------------

        ' ヘッダーの設定

        DtCs.MinimumCapacity = 1

        DtCs.Columns.Add("電荷", GetType(String))

        Dim DtRow As DataRow = DtCs.NewRow
        DtRow(0) = Str(0)

        DtCs.Rows.Add(DtRow)

        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " FDatStore:電荷データ"

    ''' <summary>
    ''' Write-back, append and compaction for KelecP and QelecP, keyed by the node number in column
    ''' 1 with the charge in column 2. A negative node number removes the entry.
    ''' </summary>
    Private Sub FDatStore()

        Dim i, j, k, Jpoint As Integer

        ' 境界点のデータ

        If Ndata > 0 Then
            For k = 1 To Ndata
                j = k - 1
                Jpoint = KDset(k)
                KelecP(Jpoint) = Val(Dtx.Rows(j)(1))
                QelecP(Jpoint) = Val(Dtx.Rows(j)(2))
            Next k
        End If

        ' Row Ndata is the trailing row; only a positive node number there adds a charge entry.
        Jpoint = Val(Dtx.Rows(Ndata)(1))

        ' 追加の境界点のデータ

        If Jpoint > 0 Then

            Dim IPN(NelecP) As Integer
            Dim PDVAL(NelecP) As Single

            For i = 1 To NelecP
                IPN(i) = KelecP(i)
                PDVAL(i) = QelecP(i)
            Next i

            k = NelecP + 1
            ReDim KelecP(k), QelecP(k)

            For i = 1 To NelecP
                KelecP(i) = IPN(i)
                QelecP(i) = PDVAL(i)
            Next i

            ' After the copy loop, i equals NelecP + 1, which is k, so this writes the new last
            ' slot. With NelecP = 0 the loop body is skipped and i is 1, which again equals k.
            KelecP(i) = Jpoint
            QelecP(i) = Val(Dtx.Rows(Ndata)(2))

            NelecP = k
            NelecPb = NelecP

        End If

        '　データの整理
        j = 0
        ' An entry is kept when its node number is 0 or more; for example, NelecP = 3 with entry 1
        ' set to -1 leaves j = 2.
        For i = 1 To NelecP
            If KelecP(i) >= 0 Then j = j + 1
        Next i

        If j < NelecP Then

            Dim IPN(NelecP) As Integer
            Dim PDVAL(NelecP) As Single

            For i = 1 To NelecP
                IPN(i) = KelecP(i)
                PDVAL(i) = QelecP(i)
            Next i

            ReDim KelecP(j), QelecP(j)

            j = 0
            For i = 1 To NelecP
                If IPN(i) >= 0 Then
                    j = j + 1
                    KelecP(j) = IPN(i)
                    QelecP(j) = PDVAL(i)
                End If
            Next i

            NelecP = j
            NelecPb = NelecP
        End If

    End Sub

#End Region

#Region " FDatStoreS:電荷データ  一括変更用"

    ''' <summary>
    ''' Bulk charge update over the nodes flagged in KAppPoint. Kind 0 appends an entry with the
    ''' row-0 charge for each flagged node and calls FDatDupCheck. Any other kind zeroes the node
    ''' number of every entry on a flagged node and compacts in place, keeping only positive node
    ''' numbers without resizing the arrays.
    ''' </summary>
    Private Sub FDatStoreS(ByVal kind As Integer)

        Dim i, k, j, NcheckS As Integer
        Dim ZV As Single

        If kind = 0 Then

            ZV = Val(Dtx.Rows(0)(0))

            j = NelecP
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    j = j + 1
                End If
            Next i

            Dim IPN(NelecP) As Integer
            Dim PDVAL(NelecP) As Single

            For i = 1 To NelecP
                IPN(i) = KelecP(i)
                PDVAL(i) = QelecP(i)
            Next i

            ReDim KelecP(j), QelecP(j)
            For i = 1 To NelecP
                KelecP(i) = IPN(i)
                QelecP(i) = PDVAL(i)
            Next i

            j = NelecP
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    j = j + 1
                    KelecP(j) = i
                    QelecP(j) = ZV
                End If
            Next i

            NelecP = j
            NelecPb = NelecP

            Call FDatDupCheck(NcheckS)

        Else

            '境界条件チェック
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    For k = 1 To NelecP
                        If i = KelecP(k) Then
                            KelecP(k) = 0
                        End If
                    Next k
                End If
            Next i

            j = 0

            For k = 1 To NelecP

                If KelecP(k) > 0 Then
                    j = j + 1
                    KelecP(j) = KelecP(k)
                    QelecP(j) = QelecP(k)
                End If
            Next k

            NelecP = j
            NelecPb = NelecP

        End If
    End Sub

#End Region

#Region " FSetCheck:節点電荷のチェック"

    ''' <summary>
    ''' Applies the same two-pass selection as BsetCheck to the charge entries. KDset receives the
    ''' index of every KelecP entry whose node is among the selected face's KsurfPoint slots, and
    ''' Ndata their count; with KindElem other than 0 nothing matches.
    ''' </summary>
    Private Sub FSetCheck()

        ' 変数定義
        Dim i, j, KDbcon, Nface As Integer

        ' ----------------------------------------
        '  設定データ数のカウント。
        ' ----------------------------------------

        ' ４角形の定義（面のみ）
        If KindElem = 0 Then
            Nface = 8
            ' 選択要素の面節点の4点のセット
            Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)
        End If

        KDbcon = 0
        If NelecP > 0 Then
            For i = 1 To NelecP
                For j = 1 To Nface
                    If KsurfPoint(j) = KelecP(i) Then
                        KDbcon = KDbcon + 1
                        Exit For
                    End If
                Next j
            Next i
        End If

        Ndata = KDbcon


        ' ----------------------------------------
        '  KDsetへのデータ設定
        ' ----------------------------------------

        If Ndata > 0 Then
            ReDim KDset(Ndata)
            KDbcon = 0
            For i = 1 To NelecP
                For j = 1 To Nface
                    If KsurfPoint(j) = KelecP(i) Then
                        KDbcon = KDbcon + 1
                        KDset(KDbcon) = i
                        Exit For
                    End If
                Next j
            Next i
        End If
    End Sub

#End Region

#Region " HDatDisp:電束データ"

    ''' <summary>
    ''' Builds the flux table for the entries in KDset: index, element number, face number and the
    ''' Pnorm value, plus a trailing row with index Nflux + 1. The labels and the value column
    ''' header are set only for KindField 0 and 1.
    ''' </summary>
    Private Sub HDatDisp()

        Dim Mat As String
        Dim i, kn As Integer
        Dim DtCs As New DataTable


        '-----------------------------------------
        '箇条書きの見出しを作成する
        '-----------------------------------------

        Mat = ""
        Select Case KindField
            Case 0
                Label1.Text = "電束固定境界の入力"
                Label2.Text = "電束密度ｑ：流出が正"
                Mat = "電束密度ｑ"
            Case 1
                Label1.Text = "磁束固定境界の入力"
                Label2.Text = "磁束密度ｑ：流出が正"
                Mat = "磁束密度ｑ"
        End Select
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"

        ' データ設定表の作成

        ' ----------------------------------------
        '  データのセット
        ' ----------------------------------------

        ' ヘッダーの設定

        DtCs.MinimumCapacity = Ndata + 1
        DtCs.Columns.Add("番号", GetType(String))
        DtCs.Columns.Add("要素番号", GetType(String))
        DtCs.Columns.Add("面番号", GetType(String))
        DtCs.Columns.Add(Mat, GetType(String))

        ' データテーブルに値を設定

        If Ndata > 0 Then
            For i = 1 To Ndata

                ' データテーブル定義
                Dim DtRow As DataRow = DtCs.NewRow

                ' 電束境界点設定

                kn = KDset(i)
                DtRow(0) = Str(kn)
                DtRow(1) = Str(KsurfFlux(kn, 1))
                DtRow(2) = Str(KsurfFlux(kn, 2))
                DtRow(3) = Str(Pnorm(kn))

                DtCs.Rows.Add(DtRow)
            Next i
        End If

        Dim DtRow2 As DataRow = DtCs.NewRow

        ' 新設用行

        kn = Nflux + 1
        DtRow2(0) = Str(kn)
        DtRow2(1) = Str(0)
        DtRow2(2) = Str(0)
        DtRow2(3) = Str(0)
        DtCs.Rows.Add(DtRow2)

        Dtx = DtCs
        DataGrid1.DataSource = Dtx
    End Sub

#End Region

#Region " HDatDispS:電束データ 一括変更用"

    ''' <summary>
    ''' Builds a one-cell table for a bulk flux value, which HDatStoreS reads from row 0, column 0.
    ''' </summary>
    Private Sub HDatDispS()

        Dim Mat As String
        Dim DtCs As New DataTable

        '-----------------------------------------
        '箇条書きの見出しを作成する
        '-----------------------------------------

        Mat = ""
        Select Case KindField
            Case 0
                Label1.Text = "電束固定境界の入力"
                Label2.Text = "電束密度ｑ：流出が正"
                Mat = "電束密度ｑ"
            Case 1
                Label1.Text = "磁束固定境界の入力"
                Label2.Text = "磁束密度ｑ：流出が正"
                Mat = "磁束密度ｑ"
        End Select
        Label3.Text = ""
        Label4.Visible = False

        ' データ設定表の作成

        ' ----------------------------------------
        '  データのセット
        ' ----------------------------------------

        '  ヘッダーの設定
        DtCs.MinimumCapacity = 1
        DtCs.Columns.Add(Mat, GetType(String))

        ' データテーブルに値を設定

        Dim DtRow As DataRow = DtCs.NewRow
        DtRow(0) = Str(0)
        DtCs.Rows.Add(DtRow)

        Dtx = DtCs
        DataGrid1.DataSource = Dtx

    End Sub

#End Region

#Region " HDatStore:電束データの記憶"

    ''' <summary>
    ''' Write-back, append and compaction for KsurfFlux and Pnorm, with the element number in column
    ''' 1, the face in column 2 and the value in column 3. The trailing row is appended only when
    ''' its element number is positive, and entries whose element number is negative are removed.
    ''' </summary>
    Private Sub HDatStore()

        Dim i, j, k, Jpoint As Integer

        ' 境界点のデータ

        If Ndata > 0 Then
            For k = 1 To Ndata
                j = k - 1
                Jpoint = KDset(k)
                KsurfFlux(Jpoint, 1) = Val(Dtx.Rows(j)(1))
                KsurfFlux(Jpoint, 2) = Val(Dtx.Rows(j)(2))
                Pnorm(Jpoint) = Val(Dtx.Rows(j)(3))
            Next k
        End If

        ' 追加の境界点のデータ

        Jpoint = Val(Dtx.Rows(Ndata)(1))

        If Jpoint > 0 Then

            Dim IPN(Nflux, 2) As Integer
            Dim PDVAL(Nflux) As Single

            For i = 1 To Nflux
                IPN(i, 1) = KsurfFlux(i, 1)
                IPN(i, 2) = KsurfFlux(i, 2)
                PDVAL(i) = Pnorm(i)
            Next i

            ' ReDim clears KsurfFlux and Pnorm, which is why both were copied to the temporaries
            ' first.
            k = Nflux + 1
            ReDim KsurfFlux(k, 2), Pnorm(k)

            For i = 1 To Nflux
                KsurfFlux(i, 1) = IPN(i, 1)
                KsurfFlux(i, 2) = IPN(i, 2)
                Pnorm(i) = PDVAL(i)
            Next i

            KsurfFlux(k, 1) = Jpoint
            KsurfFlux(k, 2) = Val(Dtx.Rows(Ndata)(2))
            Pnorm(k) = Val(Dtx.Rows(Ndata)(3))

            Nflux = k
            Nfluxb = Nflux

        End If

        ' 境界条件データの整理
        j = 0
        For i = 1 To Nflux
            If KsurfFlux(i, 1) >= 0 Then j = j + 1
        Next i
        If j < Nflux Then

            Dim IPN(Nflux, 2) As Integer
            Dim PDVAL(Nflux) As Single

            For i = 1 To Nflux
                IPN(i, 1) = KsurfFlux(i, 1)
                IPN(i, 2) = KsurfFlux(i, 2)
                PDVAL(i) = Pnorm(i)
            Next i

            ReDim KsurfFlux(j, 2), Pnorm(j)
            j = 0
            For i = 1 To Nflux
                If IPN(i, 1) >= 0 Then
                    j = j + 1
                    KsurfFlux(j, 1) = IPN(i, 1)
                    KsurfFlux(j, 2) = IPN(i, 2)
                    Pnorm(j) = PDVAL(i)
                End If
            Next i

            Nflux = j
            Nfluxb = Nflux
        End If
    End Sub

#End Region

#Region " HDatStoreS:電束データの記憶　一括削除"

    ''' <summary>
    ''' Bulk flux update over the faces flagged in KAppSide. Kind 0 appends an entry with the row-0
    ''' value for each flagged face and calls HDatDupCheck. Any other kind marks matching entries by
    ''' zeroing their element number and compacts in place.
    ''' </summary>
    Private Sub HDatStoreS(ByVal kind As Integer)

        Dim i, ks, j, k, JelemD, JsideD, NcheckS As Integer
        Dim PV As Single

        ' As in BSDatStoreS, faces are scanned only when KindElem is 0; otherwise ks is 0 and
        ' nothing is added or removed.
        If KindElem = 0 Then
            ks = 6
        End If


        If kind = 0 Then

            'データ取得
            PV = Val(Dtx.Rows(0)(0))

            j = Nflux
            For i = 1 To Nelem
                For k = 1 To ks
                    If KAppSide(i, k) > 0 Then
                        j = j + 1
                    End If
                Next k
            Next i

            ' 元のデータを保存
            Dim IPN(Nflux, 2) As Integer
            Dim PDVAL(Nflux) As Single

            For i = 1 To Nflux
                IPN(i, 1) = KsurfFlux(i, 1)
                IPN(i, 2) = KsurfFlux(i, 2)
                PDVAL(i) = Pnorm(i)
            Next i

            ReDim KsurfFlux(j, 2), Pnorm(j)

            For i = 1 To Nflux
                KsurfFlux(i, 1) = IPN(i, 1)
                KsurfFlux(i, 2) = IPN(i, 2)
                Pnorm(i) = PDVAL(i)
            Next i

            ' 設定データの追加

            j = Nflux
            For i = 1 To Nelem
                For k = 1 To ks
                    If KAppSide(i, k) > 0 Then
                        j = j + 1
                        KsurfFlux(j, 1) = i
                        KsurfFlux(j, 2) = k
                        Pnorm(j) = PV
                    End If
                Next k
            Next i
            Nflux = j
            Nfluxb = Nflux
            Call HDatDupCheck(NcheckS)

        Else
            '境界条件チェック
            For i = 1 To Nelem
                For k = 1 To ks
                    If KAppSide(i, k) > 0 Then
                        For j = 1 To Nflux
                            JelemD = KsurfFlux(j, 1)
                            JsideD = KsurfFlux(j, 2)
                            If JelemD = i And JsideD = k Then
                                KsurfFlux(j, 1) = 0
                            End If
                        Next j
                    End If
                Next k
            Next i

            j = 0
            For i = 1 To Nflux

                If KsurfFlux(i, 1) > 0 Then
                    j = j + 1
                    KsurfFlux(j, 1) = KsurfFlux(i, 1)
                    KsurfFlux(j, 2) = KsurfFlux(i, 2)
                    Pnorm(j) = Pnorm(i)
                End If
            Next i

            Nflux = j
            Nfluxb = j
        End If
    End Sub

#End Region

#Region " HsetCheck:電束境界条件のチェック"

    ''' <summary>
    ''' Finds the first flux entry on the selected element and face. Ndata is 1 with KDset(1) set to
    ''' its index, or 0 when none matches.
    ''' </summary>
    Private Sub HsetCheck()

        ' 変数定義
        Dim i, KDbcon, KDB As Integer

        ' ----------------------------------------
        '  設定データ数のカウント。
        ' -----------------------------------------
        KDbcon = 0
        KDB = 0
        If Nflux > 0 Then
            For i = 1 To Nflux
                If KsurfFlux(i, 1) = KmouseElem And KsurfFlux(i, 2) = KmouseSurf Then
                    KDbcon = 1
                    KDB = i
                    Exit For
                End If
            Next i
        End If
        Ndata = KDbcon

        ' ----------------------------------------
        '  KDsetへのデータ設定
        ' ----------------------------------------

        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = KDB
        End If

    End Sub

#End Region

#Region " ボタンのプログラム"

    ''' <summary>
    ''' Applies the edits. In individual mode (KDrawDatMod 0) it calls the store method matching
    ''' KmouseDset; otherwise it calls the bulk store method with kind 0, which adds entries or sets
    ''' materials. Every branch except a rejected bulk material number then reports completion, sets
    ''' KmouseDchange to 1 and closes the form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        Select Case KDrawDatMod
            Case 0
                '設定ボタン
                Select Case KmouseDset
                    Case 1
                        Call EDatStore()
                    Case 2
                        Call BDatStore()
                    Case 3
                        Call BSDatStore()
                    Case 4
                        Call HDatStore()
                    Case 5
                        Call FDatStore()
                End Select
            Case Else
                Dim kh As Integer
                Select Case KmouseDset
                    Case 1
                        Call EDatStoreS(kh)
                        ' A material number of 0 leaves the form open so the value can be
                        ' corrected.
                        If kh < 0 Then
                            Exit Sub
                        End If
                    Case 2
                        Call BDatStoreS(0)
                    Case 3
                        Call BSDatStoreS(0)
                    Case 4
                        Call HDatStoreS(0)
                    Case 5
                        Call FDatStoreS(0)
                End Select
        End Select


        MsgBox("データ変更を終了しました。", , "処理終了")
        KmouseDchange = 1
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without storing and without setting KmouseDchange. In bulk mode for element
    ''' materials, it first restores the KdrawElem flags from KdrawElemOld, the same restore
    ''' EDatStoreS performs on success.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止ボタン
        If KDrawDatMod > 0 Then
            Select Case KmouseDset
                Case 1
                    Dim i As Integer
                    For i = 1 To Nelem
                        KdrawElem(i) = KdrawElemOld(i)
                    Next i
            End Select
        End If

        Me.Close()

    End Sub

#End Region

    ''' <summary>
    ''' Chooses the table to show for KmouseDset. In individual mode each check method must run
    ''' before its display method, because the display reads Ndata and KDset. Button3 is hidden in
    ''' individual mode and for bulk material editing, and stays available for the other bulk kinds
    ''' to remove entries.
    ''' </summary>
    Private Sub ElMa3DDraw2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Dt As String = ""

        If KDrawDatMod = 0 Then
            Select Case KmouseDset
                Case 1
                    Call EDatDisp()
                Case 2
                    Call BsetCheck()
                    Call BDatDisp()
                Case 3
                    Call BSsetCheck()
                    Call BSDatDisp()
                Case 4
                    Call HsetCheck()
                    Call HDatDisp()
                Case 5
                    Call FSetCheck()
                    Call FDatDisp()
            End Select

            Button3.Enabled = False
            Button3.Visible = False
        Else
            Select Case KmouseDset
                Case 1
                    Call EDatDispS()
                    Button3.Enabled = False
                    Button3.Visible = False
                Case 2
                    Select Case KindField
                        Case 0
                            Label1.Text = "電位固定･非固定の節点の入力"
                            Dt = ""
                        Case 1
                            Label1.Text = "磁位固定･非固定の節点の入力"
                            Dt = ""
                        Case 2
                            Label1.Text = "Ａ固定･非固定の節点の入力"
                            Dt = "Ａ：磁気ベクトルポテンシャル"
                        Case 3
                            Label1.Text = "変数固定･非固定の節点の入力"
                            Dt = "Ａ：磁気ベクトルポテンシャル"
                    End Select
                    Label2.Text = Dt + "   ［拘束区分］0:非固定、1:固定"
                    Call BDatDispS()
                Case 3
                    Dt = ""
                    Select Case KindField
                        Case 0
                            Label1.Text = "電位固定･非固定の面の入力"
                            Dt = ""
                        Case 1
                            Label1.Text = "磁位固定･非固定の面の入力"
                            Dt = ""
                        Case 2
                            Label1.Text = "Ａ固定･非固定の面の入力"
                            Dt = "Ａ：磁気ベクトルポテンシャル"
                        Case 3
                            Label1.Text = "変数固定･非固定の面の入力"
                            Dt = "Ａ：磁気ベクトルポテンシャル"
                    End Select
                    Label2.Text = Dt + "   ［拘束区分］0:非固定、1:固定"
                    ' Bulk face constraints reuse the table built by BDatDispS; its columns start
                    ' at 0, as BSDatStoreS expects.
                    Call BDatDispS()
                Case 4
                    ' For flux and charge, the display method sets its own labels.
                    Call HDatDispS()
                Case 5
                    Call FDatDispS()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Any mouse release over the grid sets KdataChange to 1, whether or not a value was edited.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1
    End Sub

    ''' <summary>
    ''' Bulk removal: calls the store method with kind 1 for KmouseDset 2 to 5, then reports
    ''' completion, sets KmouseDchange and closes the form.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        '一括削除用データ設定ボタン
        Select Case KmouseDset
            Case 2
                Call BDatStoreS(1)
            Case 3
                Call BSDatStoreS(1)
            Case 4
                Call HDatStoreS(1)
            Case 5
                Call FDatStoreS(1)
        End Select

        MsgBox("データ変更を終了しました。", , "処理終了")
        KmouseDchange = 1
        Me.Close()
    End Sub
    ' The grid binds with AutoSizeColumnsMode None (AllCells throws from Mono's DataGridView while
    ' binding) and sizes its columns to all cells once each binding is complete.
    Private Sub DataGrid1_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DataGrid1.DataBindingComplete
        DataGrid1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub
End Class
