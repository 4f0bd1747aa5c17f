' Main menu form and program start point: Main runs it, and each menu item either opens another
' form or toggles an option. Many items first call DataStoreCheck and stop only when it returns
' MsgBoxResult.No, while several others instead require Nelem and Npoint to be at least 1. Shared
' values such as InOut, KindPost, KindBatch and Fm are set before the target form is created, so
' that form sees them. On load the options and recent-file list are read, and UFileAtreat turns
' UFileA(1..6) into six menu items, rebuilt on popup whenever KnewUFileA is above 0.
Option Explicit On 
Public Class ElMa3DMenu
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    Public Shared Sub Main()
        ' Passes the form's default instance to Application.Run, so the message loop lasts until
        ' this menu form closes.
        Application.Run(ElMa3DMenu)
    End Sub

    ''' <summary>
    ''' The menu items used by the handlers below exist only after InitializeComponent has run.
    ''' </summary>
    Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' InOut = 0 is the value the file-load item uses, and the save item uses 1. Like that item,
    ''' it asks first when the model has unsaved changes. Fm must be set before AnalDat6 is created.
    ''' </summary>
    Private Sub UFileAOpen(ByVal i As Integer)
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore = MsgBoxResult.No Then Exit Sub
        ' i matches the number shown in the item text, so clicking UseFileA3 copies UFileA(3) into
        ' Fm.
        Fm = UFileA(i)
        InOut = 0
        Dim aa As New AnalDat6
        aa.Show()
    End Sub
    ''' <summary>
    ''' Rebuilds the six recent-file items from UFileA(1..6), so UFileA must be filled before this
    ''' runs.
    ''' </summary>
    Private Sub UFileAtreat()
        ' An empty entry disables its item and blanks its text; otherwise the slot number is
        ' prefixed, e.g. UFileA(2) = "a.dat" gives the text "2: a.dat".
        If UFileA(1) <> "" Then
            UseFileA1.Enabled = True : UseFileA1.Text = "1: " + UFileA(1)
        Else
            UseFileA1.Enabled = False : UseFileA1.Text = ""
        End If
        If UFileA(2) <> "" Then
            UseFileA2.Enabled = True : UseFileA2.Text = "2: " + UFileA(2)
        Else
            UseFileA2.Enabled = False : UseFileA2.Text = ""
        End If
        If UFileA(3) <> "" Then
            UseFileA3.Enabled = True : UseFileA3.Text = "3: " + UFileA(3)
        Else
            UseFileA3.Enabled = False : UseFileA3.Text = ""
        End If
        If UFileA(4) <> "" Then
            UseFileA4.Enabled = True : UseFileA4.Text = "4: " + UFileA(4)
        Else
            UseFileA4.Enabled = False : UseFileA4.Text = ""
        End If
        If UFileA(5) <> "" Then
            UseFileA5.Enabled = True : UseFileA5.Text = "5: " + UFileA(5)
        Else
            UseFileA5.Enabled = False : UseFileA5.Text = ""
        End If
        If UFileA(6) <> "" Then
            UseFileA6.Enabled = True : UseFileA6.Text = "6: " + UFileA(6)
        Else
            UseFileA6.Enabled = False : UseFileA6.Text = ""
        End If
        ' Clearing the flag keeps the popup handler from rebuilding the list again until other
        ' code sets KnewUFileA above 0.
        KnewUFileA = 0
    End Sub

    Private Sub ElMa3DMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DirOpen = System.Windows.Forms.Application.StartupPath
        Cr = vbCrLf
        ' Every option defaults to 1 before OptFileIn runs, so a value OptFileIn leaves unchanged
        ' stays on.
        For i As Integer = 1 To 3
            Koption(i) = 1
        Next
        OptFileIn() 'オプションファイル読み込み
        ' Items are only checked here, never unchecked, so an option that reads 0 keeps the check
        ' state set in the designer.
        If Koption(1) > 0 Then MenuOpt1.Checked = True
        If Koption(2) > 0 Then MenuOpt2.Checked = True
        If Koption(3) > 0 Then MenuOpt3.Checked = True
        ' Must come before UFileAtreat, which reads the UFileA entries this loads.
        UseFileAIn() '最近使用したファイル読み込み
        UFileAtreat()
    End Sub

    Private Sub MenuCal0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCal0.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        ' The calculation form opens only when DataStoreCheck does not return MsgBoxResult.No.
        ' KindBatch 0 here and 1 in MenuCalB select single or batch runs.
        If DataStore <> MsgBoxResult.No Then
            KindBatch = 0
            Dim aa As New ElMa3DCalc
            aa.Show()
        End If
    End Sub

    Private Sub MenuContour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuContour.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            ' KindPost is set before ElMa3DPost is created; the four post items share that form
            ' and differ only in this value, 1 to 4.
            KindPost = 1
            Dim aa As New ElMa3DPost
            aa.Show()
        End If
    End Sub

    Private Sub MenuVector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVector.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            KindPost = 2
            Dim aa As New ElMa3DPost
            aa.Show()
        End If
    End Sub

    Private Sub MenuPostM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostM.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            KindPost = 3
            Dim aa As New ElMa3DPost
            aa.Show()
        End If
    End Sub

    Private Sub MenuPostKD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostKD.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            KindPost = 4
            Dim aa As New ElMa3DPost
            aa.Show()
        End If
    End Sub

    Private Sub MenuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEnd.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        ' End stops the process at once, so FormClosing handlers and Dispose of open forms do not
        ' run. It is reached only when DataStoreCheck does not return MsgBoxResult.No.
        If DataStore <> MsgBoxResult.No Then
            End
        End If
    End Sub

    Private Sub MenuFile0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile0.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            ' Same path as a recent-file item but without setting Fm, so AnalDat6 opens with InOut
            ' = 0 and whatever Fm already holds.
            InOut = 0
            Dim aa As New AnalDat6
            aa.Show()
        End If
    End Sub

    Private Sub MenuFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile1.Click
        ' Opens with no DataStoreCheck and no structure check.
        Dim aa As New ElMa3DDat1
        aa.Show()
    End Sub

    Private Sub MenuFile3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile3.Click
        ' Sets InOut to 1 and opens AnalDat6 with no DataStoreCheck, since saving does not discard
        ' the current data.
        InOut = 1
        Dim aa As New AnalDat6
        aa.Show()
    End Sub

    Private Sub MenuFile5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile5.Click
        ' Both counts must be at least 1; e.g. Nelem = 5 with Npoint = 0 still shows the error and
        ' the form is not opened.
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー") : Exit Sub
        End If
        ' Elem3DPrep runs before ElMa3DDraw is created, so the drawing form starts from prepared
        ' data.
        Elem3DPrep()
        Dim aa As New ElMa3DDraw
        aa.Show()
    End Sub

    Private Sub MenuFile6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile6.Click
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー") : Exit Sub
        End If
        Dim aa As New AnalDat8
        aa.Show()
    End Sub

    Private Sub MenuFile7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile7.Click
        Dim aa As New ElMa3DDat9
        aa.Show()
    End Sub

    Private Sub MenuFile8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile8.Click
        Dim DataStore As Integer
        ' DataCheck is called with 1 and the DataStore it fills is not used afterwards; no form is
        ' opened here.
        DataCheck(1, DataStore)
    End Sub

    Private Sub MenuFile9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile9.Click
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー") : Exit Sub
        End If
        Dim aa As New ElMa3DDat3
        aa.Show()
    End Sub

    Private Sub MenuFile10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile10.Click
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー") : Exit Sub
        End If
        Dim aa As New ElMa3DDat5
        aa.Show()
    End Sub

    Private Sub MenuFile11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile11.Click
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", , "データエラー") : Exit Sub
        End If
        Dim aa As New Elem3Del1
        aa.Show()
    End Sub

    Private Sub MenuFile12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile12.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            Dim aa As New X3Dout
            aa.Show()
        End If
    End Sub

    Private Sub UseFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA1.Click
        UFileAOpen(1)
    End Sub
    Private Sub UseFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA2.Click
        UFileAOpen(2)
    End Sub
    Private Sub UseFileA3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA3.Click
        UFileAOpen(3)
    End Sub
    Private Sub UseFileA4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA4.Click
        UFileAOpen(4)
    End Sub
    Private Sub UseFileA5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA5.Click
        UFileAOpen(5)
    End Sub
    Private Sub UseFileA6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA6.Click
        UFileAOpen(6)
    End Sub

    Private Sub UseFileA_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA.Popup
        ' The list is rebuilt only when KnewUFileA is above 0; otherwise the items keep the text
        ' from the last UFileAtreat call.
        If KnewUFileA > 0 Then UFileAtreat()
    End Sub

    Private Sub MenuVolume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVolume.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            Dim aa As New ElMa3DVol
            aa.Show()
        End If
    End Sub

    Private Sub MenuBoundS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBoundS.Click
        ' ReDim without Preserve makes a new 5 by 3 array of zeros (indices 0..4, 0..2),
        ' discarding earlier values before ElMa3DDat7 opens.
        ReDim BoundSVal(4, 2)
        Dim aa As New ElMa3DDat7
        aa.Show()
    End Sub

    Private Sub MenuOpt1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpt1.Click
        ' The check state and Koption(1) are flipped together, so Koption holds 1 when checked and
        ' 0 when not.
        If MenuOpt1.Checked Then
            MenuOpt1.Checked = False : Koption(1) = 0
        Else
            MenuOpt1.Checked = True : Koption(1) = 1
        End If
        ' The option file is written on every toggle, so the choice is read back by OptFileIn at
        ' the next start.
        OptFileOut()
    End Sub
    Private Sub MenuOpt2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpt2.Click
        If MenuOpt2.Checked Then
            MenuOpt2.Checked = False : Koption(2) = 0
        Else
            MenuOpt2.Checked = True : Koption(2) = 1
        End If
        OptFileOut()
    End Sub
    Private Sub MenuOpt3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpt3.Click
        If MenuOpt3.Checked Then
            MenuOpt3.Checked = False : Koption(3) = 0
        Else
            MenuOpt3.Checked = True : Koption(3) = 1
        End If
        OptFileOut()
    End Sub

    Private Sub MenuCalB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCalB.Click
        Dim DataStore As Integer
        DataStoreCheck(DataStore)
        If DataStore <> MsgBoxResult.No Then
            KindBatch = 1
            Dim aa As New ElMa3DCalB
            aa.Show()
        End If
    End Sub

End Class
