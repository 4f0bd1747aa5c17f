''' <summary>
''' Plane cut of the three viewers: sets KE3DCut and VE3DCut and hides, through PlaneCutElem,
''' every element on one side of the plane x, y or z = VE3DCut(1). The viewer's Activated handler
''' then rebuilds the picture.
''' </summary>
Public Class E3DPlaneCut

    ' The axis of the last cut; the viewer clears KE3DCut(1) once it has redrawn.
    Shared Kaxis As Integer = 1

    Private Sub E3DPlaneCut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Select Case Kaxis
            Case 1
                RadioButton1.Checked = True
            Case 2
                RadioButton2.Checked = True
            Case Else
                RadioButton3.Checked = True
        End Select
        TextBox1.Text = LTrim(Str(VE3DCut(1)))
        TextBox2.Text = LTrim(Str(VE3DCut(2)))
        If KE3DCut(2) > 0 Then
            RadioButton4.Checked = True
        Else
            RadioButton5.Checked = True
        End If
        RangeDisp()
    End Sub

    ' Shows the model's range along the chosen axis.
    Private Sub RangeDisp()
        Label3.Text = "（" & LTrim(Str(AxisMin(Kaxis))) & " ～ " & LTrim(Str(AxisMax(Kaxis))) & "）"
    End Sub

    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged
        If RadioButton1.Checked Then
            Kaxis = 1
        ElseIf RadioButton2.Checked Then
            Kaxis = 2
        Else
            Kaxis = 3
        End If
        RangeDisp()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, k As Integer
        Dim kold() As Integer = KdrawElem.Clone()
        If RadioButton4.Checked Then
            KE3DCut(2) = 1
        Else
            KE3DCut(2) = 0
        End If
        VE3DCut(1) = Val(TextBox1.Text)
        VE3DCut(2) = Val(TextBox2.Text)
        KE3DCut(1) = Kaxis
        PlaneCutElem()
        k = 0
        For i = 1 To Nelem
            If KdrawElem(i) > 0 Then k = 1 : Exit For
        Next
        If k = 0 Then
            KdrawElem = kold
            KE3DCut(1) = 0
            MsgBox("表示する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
            Exit Sub
        End If
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
