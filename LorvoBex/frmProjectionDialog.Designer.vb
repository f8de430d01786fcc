Partial Class frmProjectionDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents txtProjection As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        Me.lblCaption = New System.Windows.Forms.Label
        Me.txtProjection = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblCaption.SetBounds(9, 9, 400, 30)
        Me.txtProjection.SetBounds(9, 42, 400, 60)
        Me.txtProjection.Multiline = True
        Me.btnOK.SetBounds(248, 110, 75, 25)
        Me.btnOK.Text = "OK"
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnCancel.SetBounds(334, 110, 75, 25)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(418, 144)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCaption, Me.txtProjection, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmProjectionDialog"
        Me.Text = "Projection"
    End Sub
End Class
