<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAttributes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rdoTimeSpan = New System.Windows.Forms.RadioButton
        Me.rdoTimeInstance = New System.Windows.Forms.RadioButton
        Me.cboEndTime = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboStartField = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkOrderByFeatureName = New System.Windows.Forms.CheckBox
        Me.cboFidField = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboSnippetField = New System.Windows.Forms.ComboBox
        Me.cboFeatureNameField = New System.Windows.Forms.ComboBox
        Me.lblSnippet = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.grpSelectAttributes = New System.Windows.Forms.GroupBox
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.lvSelectedAttributes = New System.Windows.Forms.ListView
        Me.clmSelectedAttribute = New System.Windows.Forms.ColumnHeader
        Me.clmAlias = New System.Windows.Forms.ColumnHeader
        Me.btnUnselectAll = New System.Windows.Forms.Button
        Me.btnSelectAll = New System.Windows.Forms.Button
        Me.tvAttributes = New System.Windows.Forms.TreeView
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpSelectAttributes.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.chkOrderByFeatureName)
        Me.GroupBox1.Controls.Add(Me.cboFidField)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cboSnippetField)
        Me.GroupBox1.Controls.Add(Me.cboFeatureNameField)
        Me.GroupBox1.Controls.Add(Me.lblSnippet)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(508, 203)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Placemark Fields"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdoTimeSpan)
        Me.GroupBox2.Controls.Add(Me.rdoTimeInstance)
        Me.GroupBox2.Controls.Add(Me.cboEndTime)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.cboStartField)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 110)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(496, 83)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Time"
        '
        'rdoTimeSpan
        '
        Me.rdoTimeSpan.AutoSize = True
        Me.rdoTimeSpan.Location = New System.Drawing.Point(21, 52)
        Me.rdoTimeSpan.Name = "rdoTimeSpan"
        Me.rdoTimeSpan.Size = New System.Drawing.Size(76, 17)
        Me.rdoTimeSpan.TabIndex = 23
        Me.rdoTimeSpan.TabStop = True
        Me.rdoTimeSpan.Text = "Time Span"
        Me.rdoTimeSpan.UseVisualStyleBackColor = True
        '
        'rdoTimeInstance
        '
        Me.rdoTimeInstance.AutoSize = True
        Me.rdoTimeInstance.Location = New System.Drawing.Point(21, 22)
        Me.rdoTimeInstance.Name = "rdoTimeInstance"
        Me.rdoTimeInstance.Size = New System.Drawing.Size(92, 17)
        Me.rdoTimeInstance.TabIndex = 22
        Me.rdoTimeInstance.TabStop = True
        Me.rdoTimeInstance.Text = "Time Instance"
        Me.rdoTimeInstance.UseVisualStyleBackColor = True
        '
        'cboEndTime
        '
        Me.cboEndTime.Location = New System.Drawing.Point(322, 51)
        Me.cboEndTime.Name = "cboEndTime"
        Me.cboEndTime.Size = New System.Drawing.Size(158, 21)
        Me.cboEndTime.TabIndex = 20
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(226, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 19)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Time End Field:"
        '
        'cboStartField
        '
        Me.cboStartField.Location = New System.Drawing.Point(322, 18)
        Me.cboStartField.Name = "cboStartField"
        Me.cboStartField.Size = New System.Drawing.Size(158, 21)
        Me.cboStartField.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(225, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 19)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Time Start Field:"
        '
        'chkOrderByFeatureName
        '
        Me.chkOrderByFeatureName.AutoSize = True
        Me.chkOrderByFeatureName.Location = New System.Drawing.Point(321, 23)
        Me.chkOrderByFeatureName.Name = "chkOrderByFeatureName"
        Me.chkOrderByFeatureName.Size = New System.Drawing.Size(137, 17)
        Me.chkOrderByFeatureName.TabIndex = 8
        Me.chkOrderByFeatureName.Text = "Order By Feature Name"
        Me.chkOrderByFeatureName.UseVisualStyleBackColor = True
        '
        'cboFidField
        '
        Me.cboFidField.Location = New System.Drawing.Point(104, 82)
        Me.cboFidField.Name = "cboFidField"
        Me.cboFidField.Size = New System.Drawing.Size(160, 21)
        Me.cboFidField.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 19)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Placemark ID Field:"
        '
        'cboSnippetField
        '
        Me.cboSnippetField.Location = New System.Drawing.Point(104, 49)
        Me.cboSnippetField.Name = "cboSnippetField"
        Me.cboSnippetField.Size = New System.Drawing.Size(160, 21)
        Me.cboSnippetField.TabIndex = 10
        '
        'cboFeatureNameField
        '
        Me.cboFeatureNameField.Location = New System.Drawing.Point(104, 19)
        Me.cboFeatureNameField.Name = "cboFeatureNameField"
        Me.cboFeatureNameField.Size = New System.Drawing.Size(160, 21)
        Me.cboFeatureNameField.TabIndex = 6
        '
        'lblSnippet
        '
        Me.lblSnippet.Location = New System.Drawing.Point(12, 51)
        Me.lblSnippet.Name = "lblSnippet"
        Me.lblSnippet.Size = New System.Drawing.Size(88, 19)
        Me.lblSnippet.TabIndex = 11
        Me.lblSnippet.Text = "Snippet Field:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Name Field:"
        '
        'grpSelectAttributes
        '
        Me.grpSelectAttributes.Controls.Add(Me.VScrollBar1)
        Me.grpSelectAttributes.Controls.Add(Me.lvSelectedAttributes)
        Me.grpSelectAttributes.Controls.Add(Me.btnUnselectAll)
        Me.grpSelectAttributes.Controls.Add(Me.btnSelectAll)
        Me.grpSelectAttributes.Controls.Add(Me.tvAttributes)
        Me.grpSelectAttributes.Location = New System.Drawing.Point(9, 217)
        Me.grpSelectAttributes.Name = "grpSelectAttributes"
        Me.grpSelectAttributes.Size = New System.Drawing.Size(507, 301)
        Me.grpSelectAttributes.TabIndex = 9
        Me.grpSelectAttributes.TabStop = False
        Me.grpSelectAttributes.Text = "Select Attributes to Write to KML"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(466, 114)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(38, 32)
        Me.VScrollBar1.TabIndex = 10
        '
        'lvSelectedAttributes
        '
        Me.lvSelectedAttributes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmSelectedAttribute, Me.clmAlias})
        Me.lvSelectedAttributes.GridLines = True
        Me.lvSelectedAttributes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvSelectedAttributes.Location = New System.Drawing.Point(199, 18)
        Me.lvSelectedAttributes.Name = "lvSelectedAttributes"
        Me.lvSelectedAttributes.Size = New System.Drawing.Size(264, 251)
        Me.lvSelectedAttributes.TabIndex = 6
        Me.lvSelectedAttributes.UseCompatibleStateImageBehavior = False
        '
        'clmSelectedAttribute
        '
        Me.clmSelectedAttribute.Text = "Attribute"
        '
        'clmAlias
        '
        Me.clmAlias.Text = "Alias"
        '
        'btnUnselectAll
        '
        Me.btnUnselectAll.Location = New System.Drawing.Point(99, 275)
        Me.btnUnselectAll.Name = "btnUnselectAll"
        Me.btnUnselectAll.Size = New System.Drawing.Size(90, 20)
        Me.btnUnselectAll.TabIndex = 5
        Me.btnUnselectAll.Text = "Unselect All"
        Me.btnUnselectAll.UseVisualStyleBackColor = True
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(5, 275)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(90, 20)
        Me.btnSelectAll.TabIndex = 4
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'tvAttributes
        '
        Me.tvAttributes.CheckBoxes = True
        Me.tvAttributes.Location = New System.Drawing.Point(5, 18)
        Me.tvAttributes.Name = "tvAttributes"
        Me.tvAttributes.Size = New System.Drawing.Size(186, 251)
        Me.tvAttributes.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(438, 526)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(322, 526)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmAttributes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 572)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpSelectAttributes)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmAttributes"
        Me.Text = "GIS Attributes"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.grpSelectAttributes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboSnippetField As System.Windows.Forms.ComboBox
    Friend WithEvents cboFeatureNameField As System.Windows.Forms.ComboBox
    Friend WithEvents lblSnippet As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkOrderByFeatureName As System.Windows.Forms.CheckBox
    Friend WithEvents grpSelectAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents btnUnselectAll As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents tvAttributes As System.Windows.Forms.TreeView
    Friend WithEvents cboFidField As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents lvSelectedAttributes As System.Windows.Forms.ListView
    Friend WithEvents clmSelectedAttribute As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmAlias As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboEndTime As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboStartField As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rdoTimeSpan As System.Windows.Forms.RadioButton
    Friend WithEvents rdoTimeInstance As System.Windows.Forms.RadioButton
End Class
