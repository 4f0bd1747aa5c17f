''' <summary>
''' The 説明 window of the three viewers: the mouse operations that they implement.
''' </summary>
Public Class MouseShift

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Close()
    End Sub
End Class
