Partial Class frmBatch
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblSettings As System.Windows.Forms.Label
    Friend WithEvents lstFiles As System.Windows.Forms.ListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.lblSettings = New System.Windows.Forms.Label
        Me.lstFiles = New System.Windows.Forms.ListBox
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblSettings.SetBounds(9, 9, 360, 20)
        Me.lstFiles.SetBounds(9, 32, 270, 160)
        Me.btnAdd.SetBounds(288, 32, 80, 25)
        Me.btnAdd.Text = "Add..."
        Me.btnRemove.SetBounds(288, 63, 80, 25)
        Me.btnRemove.Text = "Remove"
        Me.btnOK.SetBounds(207, 200, 75, 25)
        Me.btnOK.Text = "OK"
        Me.btnCancel.SetBounds(293, 200, 75, 25)
        Me.btnCancel.Text = "Cancel"
        Me.ClientSize = New System.Drawing.Size(378, 234)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSettings, Me.lstFiles, Me.btnAdd, Me.btnRemove, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmBatch"
        Me.Text = "Batch Export to KML"
    End Sub
End Class
