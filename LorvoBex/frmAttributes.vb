''' <summary>
''' Form whose only shown behavior is closing itself when btnCancel is clicked.
''' </summary>
Public Class frmAttributes

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
