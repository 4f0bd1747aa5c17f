''' <summary>
''' Writes the finite-element model held in shared data as an X3D scene, one shape per element face
''' that stays flagged for drawing. Button1_Click drives a run: it checks that the input file opens,
''' loads it with DfileInputU, calls TmpFileOut, then DataPrep and Fx3dOut2 in that order, because
''' Fx3dOut2 reads the KSelem face flags that DataPrep sets up. The input path Fm and output path
''' Fx3d are shared with the two text boxes, and the browse buttons and form load derive the output
''' name from the input name with .x3d appended.
''' </summary>
Public Class X3Dout

    ''' <summary>
    ''' Output path, filled from TextBox2 or the dialogs and opened by Fx3dOut2.
    ''' </summary>
    Dim Fx3d As String
    ' -----------------------------------------------------------
    Private Sub DataPrep()
        '節点の関する部分はすべて合成されている
        '--- 要素に関するデータ作成 ----
        '・要素の描画フラグに初期値（１：描画）をセット
        '・表示する面に関するデータ作成
        '・要素内部の面をチェック
        '-------------------------------------------------
        Dim Nel As Integer
        '...................................
        ReDim KdrawElem(Nelem)
        ReDim KSelem(Nelem, 6)
        For Nel = 1 To Nelem
            KdrawElem(Nel) = 1
        Next
        InnerCheck2(1, Nelem)
        ' Lets the form handle pending messages before the file is written.
        Application.DoEvents()
    End Sub
    ' -----------------------------------------------------------
    '　複数の材料に対応するバージョン
    ' -----------------------------------------------------------
    Private Sub Fx3dOut2()
        Dim Nel, Ns, Nn, Nsc, Ko, i, Js, Nc, Ksx As Integer
        Dim Xc, Yc, Zc, Sx, Sy, Sz, Rr, gg, bb As Single
        Dim strw, strt As String
        Dim Xold(3) As Single
        Dim colr, colg, colb As Single

        Dim xcolor(6), ycolor(6), zcolor(6) As String

        ' For KindElem 0 each face has 8 boundary points (Ksx) and each element has 6 faces (Ko).
        If KindElem = 0 Then
            Ksx = 8
            Ko = 6
        End If
        Call AxisCheck(1, Nelem, Rr)
        ' Scales the model so its AxisCheck size maps to 4 units, e.g. Rr 2 gives scale 2.
        Rr = 4.0 / Rr
        '..... 座標軸の始点を設定 ......
        For i = 1 To 3
            ' Negative midpoint of each axis range centres the model, e.g. range 0 to 10 gives -5.
            Xold(i) = -0.5 * (AxisMax(i) + AxisMin(i))
        Next
        '......................
        For Nsc = 0 To 6
            Select Case Nsc
                Case 0
                    colr = 255
                    colg = 255
                    colb = 255
                Case 1
                    colr = 173
                    colg = 216
                    colb = 230
                Case 2
                    colr = 124
                    colg = 252
                    colb = 0
                Case 3
                    colr = 224
                    colg = 255
                    colb = 255
                Case 4
                    colr = 255
                    colg = 182
                    colb = 193
                Case 5
                    colr = 255
                    colg = 255
                    colb = 224
                Case 6
                    colr = 211
                    colg = 211
                    colb = 211
            End Select
            ' Str puts a leading space before a non-negative number, so joining the three strings
            ' later gives a space-separated triple.
            xcolor(Nsc) = Str(colr / 255.0)
            ycolor(Nsc) = Str(colg / 255.0)
            zcolor(Nsc) = Str(colb / 255.0)
        Next Nsc
        ' False makes the writer replace any existing file.
        Dim ffx3dd As New System.IO.StreamWriter(Fx3d, False)
        '------------------------------------
        strw = "<!DOCTYPE X3D PUBLIC 'ISO//Web3D//DTD X3D 3.0//EN' "
        strw = strw & "'https://www.web3d.org/specifications/x3d-3.0.dtd'>"
        ffx3dd.WriteLine(strw)
        strw = "<X3D profile='Interchange' version='3.0'>"
        ffx3dd.WriteLine(strw)
        strw = "<!-- " & Title & " -->"
        ffx3dd.WriteLine(strw)
        strw = "<head> </head>"
        ffx3dd.WriteLine(strw)
        strw = "<Scene>"
        ffx3dd.WriteLine(strw)
        strw = "  <Transform rotation='1.0 0.0 0.0 0.524'>"
        ffx3dd.WriteLine(strw)
        strw = "  <Transform rotation='0.0 1.0 0.0 0.524'>"
        ffx3dd.WriteLine(strw)
        strw = "  <Transform scale='"
        strt = Str(Rr)
        ' The same Str string is repeated three times, giving one scale factor on each axis.
        strw = strw & strt & strt & strt & "' rotation='1.0 0.0 0.0 -1.571'>"
        ffx3dd.WriteLine(strw)
        strw = "  <Transform translation='"
        For i = 1 To 3
            ' The innermost transform applies the centring shift before the outer scale and
            ' rotations.
            strw = strw + " " + Str(Xold(i))
        Next
        strw = strw + "'>"
        ffx3dd.WriteLine(strw)
        '------------------------------------
        For Nel = 1 To Nelem
            For Ns = 1 To Ko
                If KSelem(Nel, Ns) = 0 Then
                    ' Material numbers cycle through the seven colours, e.g. material 1 gives 0
                    ' and material 9 gives 1.
                    Js = (NumMat(Nel) - 1) Mod 7
                    If KindElem = 0 Then
                        ' SurfaceSet fills KsurfPoint with the node numbers of face Ns, which the
                        ' loops below index from 1 to Ksx.
                        SurfaceSet(Nel, Ns, KsurfPoint)
                    End If
                    '------------------------
                    Xc = 0
                    Yc = 0
                    Zc = 0
                    For Nc = 1 To Ksx
                        Nn = KsurfPoint(Nc)
                        If KindElem = 0 Then
                            If Nc Mod 2 > 0 Then
                                gg = -0.25
                            Else
                                gg = 0.5
                            End If
                        End If
                        Xc = Xc + gg * Xdata(Nn)
                        Yc = Yc + gg * Ydata(Nn)
                        Zc = Zc + gg * Zdata(Nn)
                    Next
                    '...............
                    strw = "  <Shape>"
                    ffx3dd.WriteLine(strw)
                    strw = "    <IndexedFaceSet colorPerVertex='false' convex='false'"
                    ffx3dd.WriteLine(strw)
                    ' Builds a fan of triangles around the centre, which is point 0; each triangle
                    ' joins two neighbouring boundary points, and the last joins point 8 back to
                    ' point 1.
                    For Nc = 1 To Ksx

                        Select Case Nc
                            Case 1
                                strw = "     coordIndex='1 2 0 -1,"
                            Case 2
                                strw = strw + " 2 3 0 -1,"
                            Case 3
                                strw = strw + " 3 4 0 -1,"
                            Case 4
                                strw = strw + " 4 5 0 -1,"
                            Case 5
                                strw = strw + " 5 6 0 -1,"
                            Case 6
                                If KindElem = 0 Then
                                    strw = strw + " 6 7 0 -1,"
                                End If
                            Case 7
                                strw = strw + " 7 8 0 -1,"
                            Case 8
                                strw = strw + " 8 1 0 -1' >"
                        End Select
                    Next Nc
                    ffx3dd.WriteLine(strw)
                    ' The point list starts with the centre (index 0), followed by the boundary
                    ' nodes in KsurfPoint order, matching the indices in coordIndex.
                    strt = "      <Coordinate point=' "
                    For Nc = 0 To Ksx
                        If Nc = 0 Then
                            Sx = Xc
                            Sy = Yc
                            Sz = Zc
                            strw = ""
                        Else
                            Nn = KsurfPoint(Nc)
                            Sx = Xdata(Nn)
                            Sy = Ydata(Nn)
                            Sz = Zdata(Nn)
                        End If
                        ' The # pattern writes no digit for a zero integer part, so a value that
                        ' rounds to zero would leave no number; near-zero values are written as 0
                        ' instead.
                        If Math.Abs(Sx) < 0.000001 Then
                            strw = strw & " 0"
                        Else
                            strw = strw & " " & Sx.ToString("###.######")
                        End If
                        If Math.Abs(Sy) < 0.000001 Then
                            strw = strw & " 0"
                        Else
                            strw = strw & " " & Sy.ToString("###.######")
                        End If
                        If Math.Abs(Sz) < 0.000001 Then
                            strw = strw & " 0"
                        Else
                            strw = strw & " " & Sz.ToString("###.######")
                        End If
                        ' Points are separated by commas, and the last one closes the attribute
                        ' and the element.
                        If Nc < Ksx Then
                            strw = strw & ","
                        Else
                            strw = strw & "' />"
                        End If
                    Next
                    strw = strt & strw
                    ffx3dd.WriteLine(strw)
                    strw = "    </IndexedFaceSet>"
                    ffx3dd.WriteLine(strw)
                    strw = "    <Appearance>"
                    ffx3dd.WriteLine(strw)
                    strw = "      <Material diffuseColor='"
                    ' Js picks one of the seven colour triples, so every face of an element gets
                    ' the same colour.
                    strw = strw & xcolor(Js) & ycolor(Js) & zcolor(Js) & "' />"
                    ffx3dd.WriteLine(strw)
                    strw = "    </Appearance>"
                    ffx3dd.WriteLine(strw)
                    strw = "  </Shape>"
                    ffx3dd.WriteLine(strw)
                End If
            Next Ns
        Next Nel
        ' Four closing tags match the four nested Transform elements opened before the faces.
        strw = "  </Transform>"
        ffx3dd.WriteLine(strw)
        ffx3dd.WriteLine(strw)
        ffx3dd.WriteLine(strw)
        ffx3dd.WriteLine(strw)
        strw = "  <Background skyColor='0.7 1 1, 0.7 1 1' skyAngle='1.5708'"
        strw = strw & " groundColor='0.7 1 1, 0.7 1 1' groundAngle='1.5708' />"
        ffx3dd.WriteLine(strw)
        '------------------------------------
        strw = "</Scene>"
        ffx3dd.WriteLine(strw)
        strw = "</X3D>"
        ffx3dd.WriteLine(strw)

        ffx3dd.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Fm = TextBox1.Text
        Fx3d = TextBox2.Text
        '---- 入力ファイルの存在とその形式を調べる ----
        Try
            ' Opening and closing the reader at once only proves the file can be read before the
            ' full load is tried.
            Dim ffin As New System.IO.StreamReader(Fm)
            ffin.Close()
        Catch
            KfileOK = 0
            MsgBox("構造ファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try
        '----- データファイルのロードとチェック ---
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        KdataChange = 0
        ' TmpFileOut runs after a successful load and before the data is prepared and written.
        Call TmpFileOut()
        Call DataPrep()
        ' Only the writing step is guarded, so a failure there shows a message and keeps the form
        ' open.
        Try
            Call Fx3dOut2()
        Catch ex As Exception
            MsgBox("X3Dファイルを出力できません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        MsgBox("X3Dファイルを出力しました。", MsgBoxStyle.OkOnly, "ファイル出力完了")
        ' The form closes only after the file is written.
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim drpath As String
        drpath = ""
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        ' Filter index 2 selects the .dat entry, the second in the filter list.
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        Fm = OpenFileDialog1.FileName
        TextBox1.Text = Fm
        ' With no file chosen the output name is left as it was.
        If Fm = "" Then Exit Sub

        Call FileName(Fm, drpath)
        ' The output path is drpath from FileName with .x3d appended.
        Fx3d = drpath + ".x3d"
        TextBox2.Text = Fx3d

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim drpath, strt As String
        drpath = ""
        ' A held input path resets the suggested output name before the dialog opens, replacing
        ' any earlier choice.
        If Fm <> "" Then
            Call FileName(Fm, drpath)
            Fx3d = drpath & ".x3d"
        End If
        strt = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = strt & "x3d)|*.x3d"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fx3d
        ' The dialog asks before creating a new file and before overwriting an existing one.
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        Fx3d = SaveFileDialog1.FileName
        TextBox2.Text = Fx3d

    End Sub

    Private Sub X3Dout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim drpath As String
        drpath = ""
        ' When no input path is held yet, TmpFileIn is called before the text boxes are filled
        ' from Fm.
        If Fm = "" Then
            Call TmpFileIn()
        End If
        TextBox1.Text = Fm
        If Fm <> "" Then
            Call FileName(Fm, drpath)
            Fx3d = drpath & ".x3d"
            TextBox2.Text = Fx3d
        Else
            TextBox2.Text = ""
        End If

    End Sub

End Class
