''' <summary>
''' A dialog whose Button1 sets DialogResult to OK and Button2 to Cancel, which closes the form when
''' it is shown modally.
''' </summary>
Public Class TextReadWindow
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
