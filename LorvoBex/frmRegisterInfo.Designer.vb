<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegisterInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRegisterInfo))
        Me.lblLorvoBex = New System.Windows.Forms.Label
        Me.lblInfoHeader = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.btnRegister = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lnkLorvoBex = New System.Windows.Forms.LinkLabel
        Me.btnContinue = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLorvoBex
        '
        Me.lblLorvoBex.AutoSize = True
        Me.lblLorvoBex.Font = New System.Drawing.Font("Microsoft Sans Serif", 19.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLorvoBex.Location = New System.Drawing.Point(9, 7)
        Me.lblLorvoBex.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLorvoBex.Name = "lblLorvoBex"
        Me.lblLorvoBex.Size = New System.Drawing.Size(172, 31)
        Me.lblLorvoBex.TabIndex = 0
        Me.lblLorvoBex.Text = "LorvoBex"
        '
        'lblInfoHeader
        '
        Me.lblInfoHeader.AutoSize = True
        Me.lblInfoHeader.Location = New System.Drawing.Point(24, 41)
        Me.lblInfoHeader.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblInfoHeader.Name = "lblInfoHeader"
        Me.lblInfoHeader.Size = New System.Drawing.Size(185, 13)
        Me.lblInfoHeader.TabIndex = 1
        Me.lblInfoHeader.Text = "A GIS Interface for Google (TM) Earth"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(23, 63)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(348, 58)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.TabStop = False
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.ForeColor = System.Drawing.Color.Red
        Me.TextBox2.Location = New System.Drawing.Point(23, 127)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(330, 34)
        Me.TextBox2.TabIndex = 3
        Me.TextBox2.TabStop = False
        Me.TextBox2.Text = "In 'Evaluation Mode' LorvoBex will only convert 500 features."
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(289, 159)
        Me.btnRegister.Margin = New System.Windows.Forms.Padding(2)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(78, 28)
        Me.btnRegister.TabIndex = 1
        Me.btnRegister.Text = "Register"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lnkLorvoBex)
        Me.GroupBox1.Controls.Add(Me.btnContinue)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 192)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(358, 66)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'lnkLorvoBex
        '
        Me.lnkLorvoBex.AutoSize = True
        Me.lnkLorvoBex.Location = New System.Drawing.Point(16, 28)
        Me.lnkLorvoBex.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lnkLorvoBex.Name = "lnkLorvoBex"
        Me.lnkLorvoBex.Size = New System.Drawing.Size(147, 13)
        Me.lnkLorvoBex.TabIndex = 1
        Me.lnkLorvoBex.TabStop = True
        Me.lnkLorvoBex.Text = "http://www.gis-globe-tools.example"
        '
        'btnContinue
        '
        Me.btnContinue.Location = New System.Drawing.Point(196, 24)
        Me.btnContinue.Margin = New System.Windows.Forms.Padding(2)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(130, 27)
        Me.btnContinue.TabIndex = 0
        Me.btnContinue.Text = "Run Unregistered"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'frmRegisterInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(385, 271)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnRegister)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.lblInfoHeader)
        Me.Controls.Add(Me.lblLorvoBex)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmRegisterInfo"
        Me.Text = "Shareware License Information"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLorvoBex As System.Windows.Forms.Label
    Friend WithEvents lblInfoHeader As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lnkLorvoBex As System.Windows.Forms.LinkLabel
    Friend WithEvents btnContinue As System.Windows.Forms.Button
End Class
