' Computes each material's volume in a mesh of 20-node brick elements by Gauss quadrature, plus
' the center of gravity when there is one material, and writes the results to a report file.
' Button1_Click checks and loads the input file, then calls CalcExe, which scans the elements once
' per material and calls ElemCalc for each match. ElemCalc calls ShapeFunc and then JacobElem at
' every Gauss point and adds weighted sums into its ByRef arguments. ResFile1U writes the shared
' fields Vol, VTotal and XGS/YGS/ZGS. KfileOK, set to 1 only by the dialogs' FileOk handlers,
' tells the path buttons whether a name was accepted.
Imports System.IO

Public Class ElMa3DVol

    ''' <summary>
    ''' Report path, taken from TextBox2 when the calculation starts.
    ''' </summary>
    Dim Fz As String
    ''' <summary>
    ''' 1 only when there is a single material; only then does ResFile1U write the center of
    ''' gravity.
    ''' </summary>
    Dim KindWeight As Integer
    Dim VTotal As Single
    Dim XGS, YGS, ZGS As Single

    ''' <summary>
    ''' Indexed 1 to Nmat by material number; element 0 is not used.
    ''' </summary>
    Dim Vol() As Single


    Private Sub CalcExe()


        ' Sets the 3-point Gauss-Legendre rule, points ±0.7745967 (the square root of 0.6) and 0,
        ' weights 5/9, 8/9, 5/9. ElemCalc reads PosGaus and WeightG, so they must be set before it
        ' runs.
        ReDim Vol(Nmat)
        '

        PosGaus(3) = 0.7745967
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0.0#

        WeightG(1) = 5.0 / 9.0
        WeightG(3) = WeightG(1)
        WeightG(2) = 8.0 / 9.0

        If Nmat = 1 Then
            KindWeight = 1
        Else
            KindWeight = 0
        End If
        '

        VTotal = 0

        ' xvv, yvv and zvv collect the volume-weighted coordinates of all materials for the
        ' centroid. ic counts matched elements across every material.
        Dim ie, im, ic As Integer
        Dim xvv, yvv, zvv As Single
        xvv = 0.0#
        yvv = 0.0#
        zvv = 0.0#

        ic = 0
        For im = 1 To Nmat


            Dim vbuf As Single
            vbuf = 0.0#

            ' Every element is tested once per material, so the work is Nmat times Nelem tests. An
            ' element whose NumMat is outside 1 to Nmat is never counted.
            For ie = 1 To Nelem

                If NumMat(ie) = im Then


                    ' Only KindElem 0 is integrated. For any other value vbuf stays 0, so every
                    ' volume is reported as 0.
                    If KindElem = 0 Then

                        ElemCalc(ie, xvv, yvv, zvv, vbuf)

                    End If

                    ' ic climbs from 0 to 99, so the 100th matched element calls DoEvents and
                    ' resets the count. This keeps the form responsive about once per 100
                    ' elements.
                    If ic < 99 Then
                        ic = ic + 1
                    Else

                        System.Windows.Forms.Application.DoEvents()
                        ic = 0

                    End If

                End If
            Next ie


            Vol(im) = vbuf


            VTotal = VTotal + vbuf
        Next im

        ' These are Single divisions, so a VTotal of 0 gives NaN or infinity instead of an
        ' exception.
        XGS = xvv / VTotal
        YGS = yvv / VTotal
        ZGS = zvv / VTotal

        ' If the report cannot be opened, ResFile1U shows a message and returns; the label is
        ' still hidden below.
        ResFile1U()

        Label2.Visible = False


    End Sub


    ''' <summary>
    ''' Adds this element's volume to vbuf and its first moments to rmxv, rmyv and rmzv. The caller
    ''' must set PosGaus and WeightG first.
    ''' </summary>
    Private Sub ElemCalc(ie As Integer, ByRef rmxv As Single, ByRef rmyv As Single, ByRef rmzv As Single, ByRef vbuf As Single)

        Dim inc, ic, ig1, ig2, ig3, il As Integer
        Dim xval, yval, zval, wval As Single
        Dim rmg As Double

        ' The 20 node coordinates go into XE, YE and ZE, which this code never reads again;
        ' JacobElem is called after this copy.
        For ic = 1 To 20

            inc = NNelem(ie, ic)
            XE(ic) = Xdata(inc)
            YE(ic) = Ydata(inc)
            ZE(ic) = Zdata(inc)

        Next ic
        '
        il = 0
        For ig1 = 1 To Ngaus

            xval = PosGaus(ig1)
            For ig2 = 1 To Ngaus

                yval = PosGaus(ig2)

                For ig3 = 1 To Ngaus

                    ' il numbers the points from 1 to Ngaus cubed, with ig3 changing fastest;
                    ' JacobElem and XG/YG/ZG are indexed by it.
                    il = il + 1

                    zval = PosGaus(ig3)

                    ' ShapeFunc must run before JacobElem at each point because it fills Shape,
                    ' Ds, Dt and Du for that point.
                    ShapeFunc(xval, yval, zval)
                    JacobElem(ie, 1, il, rmg)

                    ' The 27 weight products add up to (5/9+8/9+5/9)^3 = 8, the volume of the cube
                    ' from -1 to 1. The center point gets (8/9)^3 ≈ 0.702 and each corner point
                    ' (5/9)^3 ≈ 0.171.
                    wval = rmg * WeightG(ig1) * WeightG(ig2) * WeightG(ig3)

                    vbuf = vbuf + wval

                    ' The point's coordinate times its weighted volume builds the first moment;
                    ' CalcExe divides the total by VTotal.
                    rmxv = rmxv + wval * XG(il)
                    rmyv = rmyv + wval * YG(il)
                    rmzv = rmzv + wval * ZG(il)

                Next ig3

            Next ig2

        Next ig1

    End Sub


    ''' <summary>
    ''' Natural coordinates s, t and u each run from -1 to 1. Nodes 1 to 8 lie on the face u=+1, 9
    ''' to 12 at u=0, and 13 to 20 on the face u=-1. Corners come first and are odd-numbered on each
    ''' face: node 1 is (-1,-1,1), 3 is (1,-1,1), 5 is (1,1,1), 7 is (-1,1,1).
    ''' </summary>
    Private Sub ShapeFunc(s As Single, t As Single, u As Single)


        Dim sp1, sp2, sp3, sq1, sq2, sq3, sr1, sr2, sr3 As Single

        sp1 = 1.0F + s
        sp2 = 1.0F - s
        sp3 = 1.0F - s * s

        sq1 = 1.0F + t
        sq2 = 1.0F - t
        sq3 = 1.0F - t * t

        sr1 = 1.0F + u
        sr2 = 1.0F - u
        sr3 = 1.0F - u * u

        '形状関数

        Shape(1) = sp2 * sq2 * sr1 * (-s - t + u - 2.0F) / 8.0F
        ' Check at the center, s=t=u=0: each corner function gives 1*1*1*(-2)/8 = -0.25 and each
        ' midside gives 1/4. That is 8*(-0.25) + 12*0.25 = 1. At node 1, Shape(1) is
        ' 2*2*2*(1+1+1-2)/8 = 1.
        Shape(2) = sp3 * sq2 * sr1 / 4.0F
        Shape(3) = sp1 * sq2 * sr1 * (s - t + u - 2.0F) / 8.0F
        Shape(4) = sp1 * sq3 * sr1 / 4.0F

        Shape(5) = sp1 * sq1 * sr1 * (s + t + u - 2.0F) / 8.0F
        Shape(6) = sp3 * sq1 * sr1 / 4.0F
        Shape(7) = sp2 * sq1 * sr1 * (-s + t + u - 2.0F) / 8.0F
        Shape(8) = sp2 * sq3 * sr1 / 4.0F

        Shape(9) = sp2 * sq2 * sr3 / 4.0F
        Shape(10) = sp1 * sq2 * sr3 / 4.0F
        Shape(11) = sp1 * sq1 * sr3 / 4.0F
        Shape(12) = sp2 * sq1 * sr3 / 4.0F

        Shape(13) = sp2 * sq2 * sr2 * (-s - t - u - 2.0F) / 8.0F
        Shape(14) = sp3 * sq2 * sr2 / 4.0F
        Shape(15) = sp1 * sq2 * sr2 * (s - t - u - 2.0F) / 8.0F
        Shape(16) = sp1 * sq3 * sr2 / 4.0F

        Shape(17) = sp1 * sq1 * sr2 * (s + t - u - 2.0F) / 8.0F
        Shape(18) = sp3 * sq1 * sr2 / 4.0F
        Shape(19) = sp2 * sq1 * sr2 * (-s + t - u - 2.0F) / 8.0F
        Shape(20) = sp2 * sq3 * sr2 / 4.0F

        '微分

        Ds(1) = sq2 * sr1 * (s + t - u + 1.0F + s) / 8.0F
        ' Ds, Dt and Du hold the s, t and u derivatives of the same 20 functions in the same node
        ' order. For example, differentiating Shape(1) in s gives sq2*sr1*(s+t-u+1+s)/8.
        Ds(2) = -sq2 * sr1 * s / 2.0F
        Ds(3) = sq2 * sr1 * (s - t + u - 1.0F + s) / 8.0F
        Ds(4) = sq3 * sr1 / 4.0F
        Ds(5) = sq1 * sr1 * (s + t + u - 1.0F + s) / 8.0F
        Ds(6) = -sq1 * sr1 * s / 2.0F
        Ds(7) = sq1 * sr1 * (s - t - u + 1.0F + s) / 8.0F
        Ds(8) = -sq3 * sr1 / 4.0F

        Ds(9) = -sq2 * sr3 / 4.0F
        Ds(10) = sq2 * sr3 / 4.0F
        Ds(11) = sq1 * sr3 / 4.0F
        Ds(12) = -sq1 * sr3 / 4.0F

        Ds(13) = sq2 * sr2 * (s + t + u + 1.0F + s) / 8.0F
        Ds(14) = -sq2 * sr2 * s / 2.0F
        Ds(15) = sq2 * sr2 * (s - t - u - 1.0F + s) / 8.0F
        Ds(16) = sq3 * sr2 / 4.0F
        Ds(17) = sq1 * sr2 * (s + t - u - 1.0F + s) / 8.0F
        Ds(18) = -sq1 * sr2 * s / 2.0F
        Ds(19) = sq1 * sr2 * (s - t + u + 1.0F + s) / 8.0F
        Ds(20) = -sq3 * sr2 / 4.0F

        Dt(1) = sp2 * sr1 * (s + t - u + 1.0F + t) / 8.0F
        Dt(2) = -sp3 * sr1 / 4.0F
        Dt(3) = sp1 * sr1 * (-s + t - u + 1.0F + t) / 8.0F
        Dt(4) = -sp1 * sr1 * t / 2.0F
        Dt(5) = sp1 * sr1 * (s + t + u - 1.0F + t) / 8.0F
        Dt(6) = sp3 * sr1 / 4.0F
        Dt(7) = sp2 * sr1 * (-s + t + u - 1.0F + t) / 8.0F
        Dt(8) = -sp2 * sr1 * t / 2.0F

        Dt(9) = -sp2 * sr3 / 4.0F
        Dt(10) = -sp1 * sr3 / 4.0F
        Dt(11) = sp1 * sr3 / 4.0F
        Dt(12) = sp2 * sr3 / 4.0F

        Dt(13) = sp2 * sr2 * (s + t + u + 1.0F + t) / 8.0F
        Dt(14) = -sp3 * sr2 / 4.0F
        Dt(15) = sp1 * sr2 * (-s + t + u + 1.0F + t) / 8.0F
        Dt(16) = -sp1 * sr2 * t / 2.0F
        Dt(17) = sp1 * sr2 * (s + t - u - 1.0F + t) / 8.0F
        Dt(18) = sp3 * sr2 / 4.0F
        Dt(19) = sp2 * sr2 * (-s + t - u - 1.0F + t) / 8.0F
        Dt(20) = -sp2 * sr2 * t / 2.0F

        Du(1) = sp2 * sq2 * (-s - t + u - 1.0F + u) / 8.0F
        Du(2) = sp3 * sq2 / 4.0F
        Du(3) = sp1 * sq2 * (s - t + u - 1.0F + u) / 8.0F
        Du(4) = sp1 * sq3 / 4.0F
        Du(5) = sp1 * sq1 * (s + t + u - 1.0F + u) / 8.0F
        Du(6) = sp3 * sq1 / 4.0F
        Du(7) = sp2 * sq1 * (-s + t + u - 1.0F + u) / 8.0F
        Du(8) = sp2 * sq3 / 4.0F

        Du(9) = -sp2 * sq2 * u / 2.0F
        Du(10) = -sp1 * sq2 * u / 2.0F
        Du(11) = -sp1 * sq1 * u / 2.0F
        Du(12) = -sp2 * sq1 * u / 2.0F

        Du(13) = sp2 * sq2 * (s + t + u + 1.0F + u) / 8.0F
        Du(14) = -sp3 * sq2 / 4.0F
        Du(15) = sp1 * sq2 * (-s + t + u + 1.0F + u) / 8.0F
        Du(16) = -sp1 * sq3 / 4.0F
        Du(17) = sp1 * sq1 * (-s - t + u + 1.0F + u) / 8.0F
        Du(18) = -sp3 * sq1 / 4.0F
        Du(19) = sp2 * sq1 * (s - t + u + 1.0F + u) / 8.0F
        Du(20) = -sp2 * sq3 / 4.0F

    End Sub

    Private Sub ResFile1U()
        Dim strLine As String
        Dim mm As Integer


        'ファイルオープン

        Dim writer As StreamWriter
        ' An unopenable or empty path makes the StreamWriter constructor throw; the catch reports
        ' it and no file is written.
        Try
            writer = New StreamWriter(Fz)
        Catch
            MsgBox("計算結果ファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try

        writer.WriteLine("＜＜体積の計算結果＞＞")

        writer.WriteLine(Title)
        strLine = "［入力データファイル］," & Fm
        writer.WriteLine(strLine)
        writer.WriteLine("-----------------------------------------------")

        strLine = "材料番号、体積"
        writer.WriteLine(strLine)

        For mm = 1 To Nmat
            ' Str leaves a leading space for the sign of a non-negative number, so the columns are
            ' separated by a comma and spaces.
            strLine = Str(mm) & ",  " & Str(Vol(mm))
            writer.WriteLine(strLine)

        Next

        If Nmat > 1 Then
            strLine = "合計,  " & Str(VTotal)
            writer.WriteLine(strLine)
        End If

        If KindWeight > 0 Then

            strLine = "重心のX座標、Y座標、Z座標"
            writer.WriteLine(strLine)
            strLine = Str(XGS) & ",  " & Str(YGS) & ",  " & Str(ZGS)
            writer.WriteLine(strLine)
        End If

        writer.WriteLine("END")

        writer.Close()

    End Sub

    ''' <summary>
    ''' The text boxes are read here, so paths typed by hand override those chosen in the dialogs.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Fm = TextBox1.Text

        Fz = TextBox2.Text


        Dim reader As StreamReader
        Try
            ' Opening and closing the file only tests that it can be read before DfileInputU
            ' parses it.
            reader = New StreamReader(Fm)
            reader.Close()


        Catch
            Dim msg As String

            KfileOK = 0

            msg = "構造ファイルが開けません！"


            MsgBox(msg, MsgBoxStyle.OkOnly, "オープンエラー")

            Exit Sub

        End Try

        Label2.Visible = True

        Dim k As Integer
        k = 0
        Try

            ' Any exception while parsing is turned into k = -1, so the form reports the failure
            ' instead of crashing.
            DfileInputU(Fm)

        Catch ex As Exception
            k = -1
        End Try

        If k < 0 Then
            Dim msg As String

            KfileOK = 0

            msg = "入力データファイルを読み込めません！"

            MsgBox(msg, MsgBoxStyle.OkOnly, "ファイルエラー")
            Label2.Visible = False

            Exit Sub

        End If

        ' CalcExe yields to the message loop, so the buttons stay off until the form closes.
        Button1.Enabled = False : Button2.Enabled = False
        CalcExe()

        Dim str2 As String
        Dim mm As Integer

        str2 = "計算が終了しました。"
        str2 = str2 & Cr & "材料番号、体積"
        For mm = 1 To Nmat
            str2 = str2 & Cr & Str(mm) & ",  " & Str(Vol(mm))

        Next


        MsgBox(str2, MsgBoxStyle.OkOnly, "計算確認")

        ' The form closes after every completed calculation, even when the report could not be
        ' written.
        Me.Close()


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim FmFile As String = ""

        ' Cleared before the dialog so that only an accepted FileOk raises it. On cancel, Fm and
        ' both text boxes stay as they were.
        KfileOK = 0
        OpenFileDialog1.Filter =
        "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            '出力ファイル名
            If Fm <> "" Then
                FileName(Fm, FmFile)
                ' The output name is the FmFile value set by FileName, followed by "-Vol.rep".
                Fz = FmFile & "-Vol.rep"
                TextBox2.Text = Fz

            End If
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim FmFile As String = ""
        Dim FilterStr As String

        ' Fz is reset from the input name even when the dialog is cancelled, but TextBox2 keeps
        ' its old text, and Button1 reads that text.
        If Fm <> "" Then
            FileName(Fm, FmFile)
            Fz = FmFile & "-Vol.rep"
        End If

        KfileOK = 0

        FilterStr = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = FilterStr & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fz

        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fz = SaveFileDialog1.FileName
            TextBox2.Text = Fz

        End If

    End Sub

    Private Sub ElMa3DVol_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Label2.Visible = False

        Dim FmFile As String = ""
        ' TmpFileIn is called only when Fm is empty. If Fm is still empty afterwards, both boxes
        ' are left blank.
        If Fm = "" Then
            TmpFileIn()

        End If

        TextBox1.Text = Fm
        If Fm <> "" Then
            FileName(Fm, FmFile)
            Fz = FmFile & "-Vol.rep"

            TextBox2.Text = Fz

        Else
            TextBox2.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Only an accepted file name reaches this handler, so KfileOK = 1 tells Button3 and Button4
    ''' the dialog succeeded.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
