Partial Class frmImageCapture
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtWarning As System.Windows.Forms.TextBox
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnCapture As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpRectangle As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMinX As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMinY As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxX As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxY As System.Windows.Forms.TextBox
    Friend WithEvents lblImageCoords As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImageCapture))
        Me.btnCapture = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnClose = New System.Windows.Forms.Button
        Me.grpRectangle = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtMinX = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMinY = New System.Windows.Forms.TextBox
        Me.txtMaxX = New System.Windows.Forms.TextBox
        Me.txtMaxY = New System.Windows.Forms.TextBox
        Me.lblImageCoords = New System.Windows.Forms.Label
        Me.txtWarning = New System.Windows.Forms.TextBox
        Me.grpRectangle.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCapture
        '
        Me.btnCapture.Location = New System.Drawing.Point(126, 201)
        Me.btnCapture.Name = "btnCapture"
        Me.btnCapture.Size = New System.Drawing.Size(74, 22)
        Me.btnCapture.TabIndex = 0
        Me.btnCapture.Text = "Capture"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(7, 201)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(74, 22)
        Me.btnClose.TabIndex = 14
        Me.btnClose.Text = "Close"
        '
        'grpRectangle
        '
        Me.grpRectangle.Controls.Add(Me.txtMaxX)
        Me.grpRectangle.Controls.Add(Me.txtMaxY)
        Me.grpRectangle.Controls.Add(Me.Label2)
        Me.grpRectangle.Controls.Add(Me.lblImageCoords)
        Me.grpRectangle.Controls.Add(Me.txtMinX)
        Me.grpRectangle.Controls.Add(Me.Label6)
        Me.grpRectangle.Controls.Add(Me.Label5)
        Me.grpRectangle.Controls.Add(Me.Label4)
        Me.grpRectangle.Controls.Add(Me.txtMinY)
        Me.grpRectangle.Location = New System.Drawing.Point(7, 46)
        Me.grpRectangle.Name = "grpRectangle"
        Me.grpRectangle.Size = New System.Drawing.Size(193, 149)
        Me.grpRectangle.TabIndex = 15
        Me.grpRectangle.TabStop = False
        Me.grpRectangle.Text = "View Bounding Rectangle"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 20)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "East:"
        '
        'txtMinX
        '
        Me.txtMinX.Location = New System.Drawing.Point(54, 97)
        Me.txtMinX.Name = "txtMinX"
        Me.txtMinX.Size = New System.Drawing.Size(125, 20)
        Me.txtMinX.TabIndex = 20
        Me.txtMinX.Text = "MinX"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 45)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 20)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "West :"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 20)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "North :"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 71)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(42, 20)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "South:"
        '
        'txtMinY
        '
        Me.txtMinY.Location = New System.Drawing.Point(54, 71)
        Me.txtMinY.Name = "txtMinY"
        Me.txtMinY.Size = New System.Drawing.Size(126, 20)
        Me.txtMinY.TabIndex = 16
        Me.txtMinY.Text = "MinY"
        '
        'txtMaxX
        '
        Me.txtMaxX.Location = New System.Drawing.Point(54, 45)
        Me.txtMaxX.Name = "txtMaxX"
        Me.txtMaxX.Size = New System.Drawing.Size(126, 20)
        Me.txtMaxX.TabIndex = 15
        Me.txtMaxX.Text = "MaxX "
        '
        'txtMaxY
        '
        Me.txtMaxY.Location = New System.Drawing.Point(54, 20)
        Me.txtMaxY.Name = "txtMaxY"
        Me.txtMaxY.Size = New System.Drawing.Size(126, 20)
        Me.txtMaxY.TabIndex = 14
        Me.txtMaxY.Text = "MaxY"
        '
        'lblImageCoords
        '
        Me.lblImageCoords.Location = New System.Drawing.Point(6, 123)
        Me.lblImageCoords.Name = "lblImageCoords"
        Me.lblImageCoords.Size = New System.Drawing.Size(173, 17)
        Me.lblImageCoords.TabIndex = 16
        Me.lblImageCoords.Text = "Capture Georeferenced Image"
        '
        'txtWarning
        '
        Me.txtWarning.BackColor = System.Drawing.SystemColors.Control
        Me.txtWarning.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWarning.ForeColor = System.Drawing.Color.Red
        Me.txtWarning.Location = New System.Drawing.Point(7, 7)
        Me.txtWarning.Multiline = True
        Me.txtWarning.Name = "txtWarning"
        Me.txtWarning.ReadOnly = True
        Me.txtWarning.Size = New System.Drawing.Size(193, 29)
        Me.txtWarning.TabIndex = 16
        Me.txtWarning.Text = "Warning: These captured images are of limited accuracy and resolution"
        '
        'frmImageCapture
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(207, 231)
        Me.Controls.Add(txtWarning)
        Me.Controls.Add(Me.grpRectangle)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnCapture)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmImageCapture"
        Me.Text = "GE Image Capture"
        Me.TopMost = True
        Me.grpRectangle.ResumeLayout(False)
        Me.grpRectangle.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
