Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMapWin2KML))
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuExport = New System.Windows.Forms.MenuItem()
        Me.mnuSaveAs = New System.Windows.Forms.MenuItem()
        Me.mnuSaveAndLoad = New System.Windows.Forms.MenuItem()
        Me.mnuSaveAsNetworkLink = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnuClose = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuSort = New System.Windows.Forms.MenuItem()
        Me.mnuCheckWindingOrder = New System.Windows.Forms.MenuItem()
        Me.mnuMakeEditable = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuBalloon = New System.Windows.Forms.MenuItem()
        Me.mnuFormOnTop = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.grpKmlOptions = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkDocLocked = New System.Windows.Forms.CheckBox()
        Me.chkDocOpen = New System.Windows.Forms.CheckBox()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.txtKmlLayerName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtOpacity = New System.Windows.Forms.TextBox()
        Me.lblPercentSymbol = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.grp3dOptions = New System.Windows.Forms.GroupBox()
        Me.chkTessellate = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cboUnits = New System.Windows.Forms.ComboBox()
        Me.lbl3dOptions = New System.Windows.Forms.Label()
        Me.cboAltitudeAttributeField = New System.Windows.Forms.ComboBox()
        Me.rdoAttribute = New System.Windows.Forms.RadioButton()
        Me.rdoInput = New System.Windows.Forms.RadioButton()
        Me.rdoZVals = New System.Windows.Forms.RadioButton()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.chkExtrude = New System.Windows.Forms.CheckBox()
        Me.cboAltitudeMode = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkLabelsAtHeight = New System.Windows.Forms.CheckBox()
        Me.chkLabelsAttached = New System.Windows.Forms.CheckBox()
        Me.chkFillPolygons = New System.Windows.Forms.CheckBox()
        Me.chkCreateCentroid = New System.Windows.Forms.CheckBox()
        Me.grpPointOptions = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkUseMapSymbols = New System.Windows.Forms.CheckBox()
        Me.chkUseMapColors = New System.Windows.Forms.CheckBox()
        Me.btnLabelRolloverColor = New System.Windows.Forms.Button()
        Me.btnLabelColor = New System.Windows.Forms.Button()
        Me.btnPointRolloverGraphic = New System.Windows.Forms.Button()
        Me.txtLabelSize = New System.Windows.Forms.TextBox()
        Me.lblLabelSize = New System.Windows.Forms.Label()
        Me.txtLabelRolloverSize = New System.Windows.Forms.TextBox()
        Me.lblLabelRolloverSize = New System.Windows.Forms.Label()
        Me.btnColor = New System.Windows.Forms.Button()
        Me.lblColor = New System.Windows.Forms.Label()
        Me.lblRolloverStyle = New System.Windows.Forms.Label()
        Me.btnPointGraphic = New System.Windows.Forms.Button()
        Me.txtRollOverSize = New System.Windows.Forms.TextBox()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.lblRollOverSize = New System.Windows.Forms.Label()
        Me.lblTextSize = New System.Windows.Forms.Label()
        Me.btnRolloverColor = New System.Windows.Forms.Button()
        Me.lblRolloverColor = New System.Windows.Forms.Label()
        Me.lblSelectedPointStyle = New System.Windows.Forms.Label()
        Me.chkRollOver = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.chkOrderFolders = New System.Windows.Forms.CheckBox()
        Me.cboFolderField = New System.Windows.Forms.ComboBox()
        Me.lblFolderField = New System.Windows.Forms.Label()
        Me.cboSnippet = New System.Windows.Forms.ComboBox()
        Me.lblSnippet = New System.Windows.Forms.Label()
        Me.chkOrderByFeatureName = New System.Windows.Forms.CheckBox()
        Me.grpSelectAttributes = New System.Windows.Forms.GroupBox()
        Me.btnEditAttributes = New System.Windows.Forms.Button()
        Me.btnUnselectAll2 = New System.Windows.Forms.Button()
        Me.btnSelectAll2 = New System.Windows.Forms.Button()
        Me.tvAttributes = New System.Windows.Forms.TreeView()
        Me.cboFeatureName = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnLoadTable = New System.Windows.Forms.Button()
        Me.btnShowSelected = New System.Windows.Forms.Button()
        Me.DataGrid1 = New System.Windows.Forms.DataGrid()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnZoomToSelected = New System.Windows.Forms.Button()
        Me.txtQueryString = New System.Windows.Forms.TextBox()
        Me.lblSearchFor = New System.Windows.Forms.Label()
        Me.tabProjection = New System.Windows.Forms.TabPage()
        Me.grpFolderOptions = New System.Windows.Forms.GroupBox()
        Me.chkFolderLocked = New System.Windows.Forms.CheckBox()
        Me.chkFolderOpen = New System.Windows.Forms.CheckBox()
        Me.txtProjection = New System.Windows.Forms.TextBox()
        Me.grpFeatureExportOptions = New System.Windows.Forms.GroupBox()
        Me.grpViewOptions = New System.Windows.Forms.GroupBox()
        Me.rdoIntersects = New System.Windows.Forms.RadioButton()
        Me.rdoWithin = New System.Windows.Forms.RadioButton()
        Me.rdoExportCurrentView = New System.Windows.Forms.RadioButton()
        Me.rdoExportSelected = New System.Windows.Forms.RadioButton()
        Me.rdoExportAll = New System.Windows.Forms.RadioButton()
        Me.GroupBoxGeoRss = New System.Windows.Forms.GroupBox()
        Me.txtGeoRSS = New System.Windows.Forms.TextBox()
        Me.chkRssExportAttributes = New System.Windows.Forms.CheckBox()
        Me.chkRssExportDescription = New System.Windows.Forms.CheckBox()
        Me.tabBalloon = New System.Windows.Forms.TabPage()
        Me.grpTemplates = New System.Windows.Forms.GroupBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.txtAdditionalInfoUrl = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtHeaderUrl = New System.Windows.Forms.TextBox()
        Me.lblHeaderUrl = New System.Windows.Forms.Label()
        Me.txtOrgIconUrl = New System.Windows.Forms.TextBox()
        Me.lblOrgIcon = New System.Windows.Forms.Label()
        Me.txtOrgWebSite = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtOrganization = New System.Windows.Forms.TextBox()
        Me.lblOrganization = New System.Windows.Forms.Label()
        Me.lstTemplates = New System.Windows.Forms.ListBox()
        Me.grpSelectedTemplate = New System.Windows.Forms.GroupBox()
        Me.lblSelectedTemplate = New System.Windows.Forms.Label()
        Me.ColumnContextMenu = New System.Windows.Forms.ContextMenu()
        Me.SortAscending = New System.Windows.Forms.MenuItem()
        Me.SortDescending = New System.Windows.Forms.MenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExportDirectory = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGeoRss = New System.Windows.Forms.ToolStripButton()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.grpKmlOptions.SuspendLayout()
        Me.grp3dOptions.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpPointOptions.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpSelectAttributes.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabProjection.SuspendLayout()
        Me.grpFolderOptions.SuspendLayout()
        Me.grpFeatureExportOptions.SuspendLayout()
        Me.grpViewOptions.SuspendLayout()
        Me.GroupBoxGeoRss.SuspendLayout()
        Me.tabBalloon.SuspendLayout()
        Me.grpTemplates.SuspendLayout()
        Me.grpSelectedTemplate.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 376)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(356, 19)
        Me.StatusBar1.TabIndex = 26
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(4, 383)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(350, 10)
        Me.ProgressBar1.TabIndex = 27
        Me.ProgressBar1.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.MenuItem1, Me.MenuItem3, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExport, Me.MenuItem6, Me.mnuClose})
        Me.mnuFile.Text = "File"
        '
        'mnuExport
        '
        Me.mnuExport.Index = 0
        Me.mnuExport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaveAs, Me.mnuSaveAndLoad, Me.mnuSaveAsNetworkLink})
        Me.mnuExport.Text = "Export"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Index = 0
        Me.mnuSaveAs.Text = "SaveAs KML/KMZ"
        '
        'mnuSaveAndLoad
        '
        Me.mnuSaveAndLoad.Index = 1
        Me.mnuSaveAndLoad.Text = "Export to GE"
        '
        'mnuSaveAsNetworkLink
        '
        Me.mnuSaveAsNetworkLink.Index = 2
        Me.mnuSaveAsNetworkLink.Text = "Export to GE as Network Link"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.Text = "-"
        '
        'mnuClose
        '
        Me.mnuClose.Index = 2
        Me.mnuClose.Text = "Close"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSort, Me.mnuCheckWindingOrder, Me.mnuMakeEditable})
        Me.MenuItem1.Text = "Options"
        '
        'mnuSort
        '
        Me.mnuSort.Enabled = False
        Me.mnuSort.Index = 0
        Me.mnuSort.Text = "Sort"
        Me.mnuSort.Visible = False
        '
        'mnuCheckWindingOrder
        '
        Me.mnuCheckWindingOrder.Index = 1
        Me.mnuCheckWindingOrder.Text = "Check Winding Order"
        Me.mnuCheckWindingOrder.Visible = False
        '
        'mnuMakeEditable
        '
        Me.mnuMakeEditable.Index = 2
        Me.mnuMakeEditable.Text = "Editable in iEarth"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuBalloon, Me.mnuFormOnTop})
        Me.MenuItem3.Text = "View"
        '
        'mnuBalloon
        '
        Me.mnuBalloon.Index = 0
        Me.mnuBalloon.Text = "Balloon"
        Me.mnuBalloon.Visible = False
        '
        'mnuFormOnTop
        '
        Me.mnuFormOnTop.Index = 1
        Me.mnuFormOnTop.Text = "Form Always on Top"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 3
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem5, Me.mnuAbout})
        Me.mnuHelp.Text = "Help"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Contents"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 2
        Me.mnuAbout.Text = "About"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.tabProjection)
        Me.TabControl1.Controls.Add(Me.tabBalloon)
        Me.TabControl1.Location = New System.Drawing.Point(3, 25)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(351, 352)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grpKmlOptions)
        Me.TabPage1.Controls.Add(Me.grp3dOptions)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(343, 326)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "KML"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grpKmlOptions
        '
        Me.grpKmlOptions.Controls.Add(Me.Label9)
        Me.grpKmlOptions.Controls.Add(Me.chkDocLocked)
        Me.grpKmlOptions.Controls.Add(Me.chkDocOpen)
        Me.grpKmlOptions.Controls.Add(Me.btnLoad)
        Me.grpKmlOptions.Controls.Add(Me.txtKmlLayerName)
        Me.grpKmlOptions.Controls.Add(Me.Label1)
        Me.grpKmlOptions.Controls.Add(Me.txtOpacity)
        Me.grpKmlOptions.Controls.Add(Me.lblPercentSymbol)
        Me.grpKmlOptions.Controls.Add(Me.Label2)
        Me.grpKmlOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpKmlOptions.Location = New System.Drawing.Point(5, 5)
        Me.grpKmlOptions.Name = "grpKmlOptions"
        Me.grpKmlOptions.Size = New System.Drawing.Size(332, 100)
        Me.grpKmlOptions.TabIndex = 26
        Me.grpKmlOptions.TabStop = False
        Me.grpKmlOptions.Text = "KML Options"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(6, 77)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 21)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "Document:"
        '
        'chkDocLocked
        '
        Me.chkDocLocked.AutoSize = True
        Me.chkDocLocked.Location = New System.Drawing.Point(146, 77)
        Me.chkDocLocked.Name = "chkDocLocked"
        Me.chkDocLocked.Size = New System.Drawing.Size(62, 17)
        Me.chkDocLocked.TabIndex = 32
        Me.chkDocLocked.Text = "Locked"
        Me.chkDocLocked.UseVisualStyleBackColor = True
        '
        'chkDocOpen
        '
        Me.chkDocOpen.AutoSize = True
        Me.chkDocOpen.Location = New System.Drawing.Point(79, 77)
        Me.chkDocOpen.Name = "chkDocOpen"
        Me.chkDocOpen.Size = New System.Drawing.Size(52, 17)
        Me.chkDocOpen.TabIndex = 31
        Me.chkDocOpen.Text = "Open"
        Me.chkDocOpen.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(276, 20)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(27, 20)
        Me.btnLoad.TabIndex = 30
        Me.btnLoad.Text = "..."
        Me.btnLoad.Visible = False
        '
        'txtKmlLayerName
        '
        Me.txtKmlLayerName.Location = New System.Drawing.Point(79, 21)
        Me.txtKmlLayerName.Name = "txtKmlLayerName"
        Me.txtKmlLayerName.Size = New System.Drawing.Size(191, 19)
        Me.txtKmlLayerName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 21)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Layer Name:"
        '
        'txtOpacity
        '
        Me.txtOpacity.Location = New System.Drawing.Point(79, 49)
        Me.txtOpacity.Name = "txtOpacity"
        Me.txtOpacity.Size = New System.Drawing.Size(43, 19)
        Me.txtOpacity.TabIndex = 1
        Me.txtOpacity.Text = "100"
        '
        'lblPercentSymbol
        '
        Me.lblPercentSymbol.Location = New System.Drawing.Point(123, 53)
        Me.lblPercentSymbol.Name = "lblPercentSymbol"
        Me.lblPercentSymbol.Size = New System.Drawing.Size(17, 15)
        Me.lblPercentSymbol.TabIndex = 27
        Me.lblPercentSymbol.Text = "%"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 21)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Opacity:"
        '
        'grp3dOptions
        '
        Me.grp3dOptions.Controls.Add(Me.chkTessellate)
        Me.grp3dOptions.Controls.Add(Me.GroupBox3)
        Me.grp3dOptions.Controls.Add(Me.chkExtrude)
        Me.grp3dOptions.Controls.Add(Me.cboAltitudeMode)
        Me.grp3dOptions.Controls.Add(Me.Label4)
        Me.grp3dOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grp3dOptions.Location = New System.Drawing.Point(7, 111)
        Me.grp3dOptions.Name = "grp3dOptions"
        Me.grp3dOptions.Size = New System.Drawing.Size(330, 211)
        Me.grp3dOptions.TabIndex = 25
        Me.grp3dOptions.TabStop = False
        Me.grp3dOptions.Text = "3D Options"
        '
        'chkTessellate
        '
        Me.chkTessellate.AutoSize = True
        Me.chkTessellate.Checked = True
        Me.chkTessellate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTessellate.Location = New System.Drawing.Point(183, 184)
        Me.chkTessellate.Name = "chkTessellate"
        Me.chkTessellate.Size = New System.Drawing.Size(118, 17)
        Me.chkTessellate.TabIndex = 32
        Me.chkTessellate.Text = "Tessellate Features"
        Me.chkTessellate.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cboUnits)
        Me.GroupBox3.Controls.Add(Me.lbl3dOptions)
        Me.GroupBox3.Controls.Add(Me.cboAltitudeAttributeField)
        Me.GroupBox3.Controls.Add(Me.rdoAttribute)
        Me.GroupBox3.Controls.Add(Me.rdoInput)
        Me.GroupBox3.Controls.Add(Me.rdoZVals)
        Me.GroupBox3.Controls.Add(Me.txtHeight)
        Me.GroupBox3.Location = New System.Drawing.Point(7, 46)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(317, 125)
        Me.GroupBox3.TabIndex = 31
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "3D Source"
        '
        'cboUnits
        '
        Me.cboUnits.Enabled = False
        Me.cboUnits.Location = New System.Drawing.Point(119, 20)
        Me.cboUnits.Name = "cboUnits"
        Me.cboUnits.Size = New System.Drawing.Size(121, 21)
        Me.cboUnits.TabIndex = 31
        '
        'lbl3dOptions
        '
        Me.lbl3dOptions.Location = New System.Drawing.Point(25, 22)
        Me.lbl3dOptions.Name = "lbl3dOptions"
        Me.lbl3dOptions.Size = New System.Drawing.Size(89, 17)
        Me.lbl3dOptions.TabIndex = 36
        Me.lbl3dOptions.Text = "Unit of measure:"
        '
        'cboAltitudeAttributeField
        '
        Me.cboAltitudeAttributeField.Enabled = False
        Me.cboAltitudeAttributeField.Location = New System.Drawing.Point(119, 47)
        Me.cboAltitudeAttributeField.Name = "cboAltitudeAttributeField"
        Me.cboAltitudeAttributeField.Size = New System.Drawing.Size(122, 21)
        Me.cboAltitudeAttributeField.TabIndex = 34
        '
        'rdoAttribute
        '
        Me.rdoAttribute.Location = New System.Drawing.Point(28, 48)
        Me.rdoAttribute.Name = "rdoAttribute"
        Me.rdoAttribute.Size = New System.Drawing.Size(94, 18)
        Me.rdoAttribute.TabIndex = 33
        Me.rdoAttribute.Text = "By Attribute:"
        '
        'rdoInput
        '
        Me.rdoInput.Checked = True
        Me.rdoInput.Location = New System.Drawing.Point(28, 74)
        Me.rdoInput.Name = "rdoInput"
        Me.rdoInput.Size = New System.Drawing.Size(70, 17)
        Me.rdoInput.TabIndex = 30
        Me.rdoInput.TabStop = True
        Me.rdoInput.Text = "By Input:"
        '
        'rdoZVals
        '
        Me.rdoZVals.Location = New System.Drawing.Point(28, 101)
        Me.rdoZVals.Name = "rdoZVals"
        Me.rdoZVals.Size = New System.Drawing.Size(104, 18)
        Me.rdoZVals.TabIndex = 35
        Me.rdoZVals.Text = "By Z Value"
        '
        'txtHeight
        '
        Me.txtHeight.Enabled = False
        Me.txtHeight.Location = New System.Drawing.Point(119, 74)
        Me.txtHeight.MaxLength = 2000
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.Size = New System.Drawing.Size(74, 19)
        Me.txtHeight.TabIndex = 32
        Me.txtHeight.Text = "0"
        '
        'chkExtrude
        '
        Me.chkExtrude.AutoSize = True
        Me.chkExtrude.Checked = True
        Me.chkExtrude.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExtrude.Location = New System.Drawing.Point(15, 183)
        Me.chkExtrude.Name = "chkExtrude"
        Me.chkExtrude.Size = New System.Drawing.Size(106, 17)
        Me.chkExtrude.TabIndex = 30
        Me.chkExtrude.Text = "Extrude Features"
        Me.chkExtrude.UseVisualStyleBackColor = True
        '
        'cboAltitudeMode
        '
        Me.cboAltitudeMode.Items.AddRange(New Object() {"Clamped To Ground", "Relative To Ground", "Absolute"})
        Me.cboAltitudeMode.Location = New System.Drawing.Point(87, 20)
        Me.cboAltitudeMode.Name = "cboAltitudeMode"
        Me.cboAltitudeMode.Size = New System.Drawing.Size(186, 21)
        Me.cboAltitudeMode.TabIndex = 2
        Me.cboAltitudeMode.Text = "Clamped To Ground"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(4, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 15)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Altitude Mode:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox1)
        Me.TabPage3.Controls.Add(Me.grpPointOptions)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(343, 326)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Properties"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkLabelsAtHeight)
        Me.GroupBox1.Controls.Add(Me.chkLabelsAttached)
        Me.GroupBox1.Controls.Add(Me.chkFillPolygons)
        Me.GroupBox1.Controls.Add(Me.chkCreateCentroid)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(333, 64)
        Me.GroupBox1.TabIndex = 33
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Polygon Options"
        '
        'chkLabelsAtHeight
        '
        Me.chkLabelsAtHeight.Location = New System.Drawing.Point(204, 24)
        Me.chkLabelsAtHeight.Name = "chkLabelsAtHeight"
        Me.chkLabelsAtHeight.Size = New System.Drawing.Size(120, 20)
        Me.chkLabelsAtHeight.TabIndex = 36
        Me.chkLabelsAtHeight.TabStop = False
        Me.chkLabelsAtHeight.Text = "Labels At Height"
        Me.chkLabelsAtHeight.Visible = False
        '
        'chkLabelsAttached
        '
        Me.chkLabelsAttached.Location = New System.Drawing.Point(204, 42)
        Me.chkLabelsAttached.Name = "chkLabelsAttached"
        Me.chkLabelsAttached.Size = New System.Drawing.Size(120, 20)
        Me.chkLabelsAttached.TabIndex = 35
        Me.chkLabelsAttached.TabStop = False
        Me.chkLabelsAttached.Text = "Labels Attached"
        Me.chkLabelsAttached.Visible = False
        '
        'chkFillPolygons
        '
        Me.chkFillPolygons.AutoSize = True
        Me.chkFillPolygons.Enabled = False
        Me.chkFillPolygons.Location = New System.Drawing.Point(11, 24)
        Me.chkFillPolygons.Name = "chkFillPolygons"
        Me.chkFillPolygons.Size = New System.Drawing.Size(84, 17)
        Me.chkFillPolygons.TabIndex = 34
        Me.chkFillPolygons.TabStop = False
        Me.chkFillPolygons.Text = "Fill Polygons"
        Me.chkFillPolygons.UseVisualStyleBackColor = True
        '
        'chkCreateCentroid
        '
        Me.chkCreateCentroid.Enabled = False
        Me.chkCreateCentroid.Location = New System.Drawing.Point(104, 24)
        Me.chkCreateCentroid.Name = "chkCreateCentroid"
        Me.chkCreateCentroid.Size = New System.Drawing.Size(94, 20)
        Me.chkCreateCentroid.TabIndex = 33
        Me.chkCreateCentroid.TabStop = False
        Me.chkCreateCentroid.Text = "Create Labels"
        '
        'grpPointOptions
        '
        Me.grpPointOptions.Controls.Add(Me.GroupBox2)
        Me.grpPointOptions.Controls.Add(Me.btnLabelRolloverColor)
        Me.grpPointOptions.Controls.Add(Me.btnLabelColor)
        Me.grpPointOptions.Controls.Add(Me.btnPointRolloverGraphic)
        Me.grpPointOptions.Controls.Add(Me.txtLabelSize)
        Me.grpPointOptions.Controls.Add(Me.lblLabelSize)
        Me.grpPointOptions.Controls.Add(Me.txtLabelRolloverSize)
        Me.grpPointOptions.Controls.Add(Me.lblLabelRolloverSize)
        Me.grpPointOptions.Controls.Add(Me.btnColor)
        Me.grpPointOptions.Controls.Add(Me.lblColor)
        Me.grpPointOptions.Controls.Add(Me.lblRolloverStyle)
        Me.grpPointOptions.Controls.Add(Me.btnPointGraphic)
        Me.grpPointOptions.Controls.Add(Me.txtRollOverSize)
        Me.grpPointOptions.Controls.Add(Me.txtSize)
        Me.grpPointOptions.Controls.Add(Me.lblRollOverSize)
        Me.grpPointOptions.Controls.Add(Me.lblTextSize)
        Me.grpPointOptions.Controls.Add(Me.btnRolloverColor)
        Me.grpPointOptions.Controls.Add(Me.lblRolloverColor)
        Me.grpPointOptions.Controls.Add(Me.lblSelectedPointStyle)
        Me.grpPointOptions.Controls.Add(Me.chkRollOver)
        Me.grpPointOptions.Controls.Add(Me.Label5)
        Me.grpPointOptions.Controls.Add(Me.Label6)
        Me.grpPointOptions.Location = New System.Drawing.Point(4, 77)
        Me.grpPointOptions.Name = "grpPointOptions"
        Me.grpPointOptions.Size = New System.Drawing.Size(333, 246)
        Me.grpPointOptions.TabIndex = 7
        Me.grpPointOptions.TabStop = False
        Me.grpPointOptions.Text = "Point Options"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkUseMapSymbols)
        Me.GroupBox2.Controls.Add(Me.chkUseMapColors)
        Me.GroupBox2.Location = New System.Drawing.Point(5, 9)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(322, 46)
        Me.GroupBox2.TabIndex = 35
        Me.GroupBox2.TabStop = False
        '
        'chkUseMapSymbols
        '
        Me.chkUseMapSymbols.Location = New System.Drawing.Point(137, 13)
        Me.chkUseMapSymbols.Name = "chkUseMapSymbols"
        Me.chkUseMapSymbols.Size = New System.Drawing.Size(112, 25)
        Me.chkUseMapSymbols.TabIndex = 22
        Me.chkUseMapSymbols.Text = "Use Map Symbols"
        '
        'chkUseMapColors
        '
        Me.chkUseMapColors.Location = New System.Drawing.Point(6, 13)
        Me.chkUseMapColors.Name = "chkUseMapColors"
        Me.chkUseMapColors.Size = New System.Drawing.Size(112, 25)
        Me.chkUseMapColors.TabIndex = 21
        Me.chkUseMapColors.Text = "Use Map Colors"
        '
        'btnLabelRolloverColor
        '
        Me.btnLabelRolloverColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLabelRolloverColor.Location = New System.Drawing.Point(242, 169)
        Me.btnLabelRolloverColor.Name = "btnLabelRolloverColor"
        Me.btnLabelRolloverColor.Size = New System.Drawing.Size(23, 19)
        Me.btnLabelRolloverColor.TabIndex = 31
        Me.btnLabelRolloverColor.Visible = False
        '
        'btnLabelColor
        '
        Me.btnLabelColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLabelColor.Location = New System.Drawing.Point(241, 63)
        Me.btnLabelColor.Name = "btnLabelColor"
        Me.btnLabelColor.Size = New System.Drawing.Size(23, 19)
        Me.btnLabelColor.TabIndex = 32
        Me.btnLabelColor.Visible = False
        '
        'btnPointRolloverGraphic
        '
        Me.btnPointRolloverGraphic.BackgroundImage = My.Resources.Resources.ylw_pushpin
        Me.btnPointRolloverGraphic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnPointRolloverGraphic.Location = New System.Drawing.Point(45, 177)
        Me.btnPointRolloverGraphic.Name = "btnPointRolloverGraphic"
        Me.btnPointRolloverGraphic.Size = New System.Drawing.Size(46, 48)
        Me.btnPointRolloverGraphic.TabIndex = 25
        Me.btnPointRolloverGraphic.UseVisualStyleBackColor = True
        Me.btnPointRolloverGraphic.Visible = False
        '
        'txtLabelSize
        '
        Me.txtLabelSize.Location = New System.Drawing.Point(147, 63)
        Me.txtLabelSize.Name = "txtLabelSize"
        Me.txtLabelSize.Size = New System.Drawing.Size(49, 20)
        Me.txtLabelSize.TabIndex = 1
        Me.txtLabelSize.Visible = False
        '
        'lblLabelSize
        '
        Me.lblLabelSize.Location = New System.Drawing.Point(104, 64)
        Me.lblLabelSize.Name = "lblLabelSize"
        Me.lblLabelSize.Size = New System.Drawing.Size(73, 18)
        Me.lblLabelSize.TabIndex = 30
        Me.lblLabelSize.Text = "Label:"
        Me.lblLabelSize.Visible = False
        '
        'txtLabelRolloverSize
        '
        Me.txtLabelRolloverSize.Location = New System.Drawing.Point(148, 171)
        Me.txtLabelRolloverSize.Name = "txtLabelRolloverSize"
        Me.txtLabelRolloverSize.Size = New System.Drawing.Size(48, 20)
        Me.txtLabelRolloverSize.TabIndex = 3
        Me.txtLabelRolloverSize.Visible = False
        '
        'lblLabelRolloverSize
        '
        Me.lblLabelRolloverSize.Location = New System.Drawing.Point(105, 173)
        Me.lblLabelRolloverSize.Name = "lblLabelRolloverSize"
        Me.lblLabelRolloverSize.Size = New System.Drawing.Size(73, 17)
        Me.lblLabelRolloverSize.TabIndex = 28
        Me.lblLabelRolloverSize.Text = "Label:"
        Me.lblLabelRolloverSize.Visible = False
        '
        'btnColor
        '
        Me.btnColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnColor.Location = New System.Drawing.Point(148, 109)
        Me.btnColor.Name = "btnColor"
        Me.btnColor.Size = New System.Drawing.Size(24, 19)
        Me.btnColor.TabIndex = 27
        Me.btnColor.Visible = False
        '
        'lblColor
        '
        Me.lblColor.Location = New System.Drawing.Point(105, 109)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(37, 18)
        Me.lblColor.TabIndex = 26
        Me.lblColor.Text = "Color:"
        Me.lblColor.Visible = False
        '
        'lblRolloverStyle
        '
        Me.lblRolloverStyle.Location = New System.Drawing.Point(5, 187)
        Me.lblRolloverStyle.Name = "lblRolloverStyle"
        Me.lblRolloverStyle.Size = New System.Drawing.Size(49, 38)
        Me.lblRolloverStyle.TabIndex = 24
        Me.lblRolloverStyle.Text = "Style:"
        Me.lblRolloverStyle.Visible = False
        '
        'btnPointGraphic
        '
        Me.btnPointGraphic.BackgroundImage = My.Resources.Resources.ylw_pushpin
        Me.btnPointGraphic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnPointGraphic.Location = New System.Drawing.Point(45, 73)
        Me.btnPointGraphic.Name = "btnPointGraphic"
        Me.btnPointGraphic.Size = New System.Drawing.Size(46, 48)
        Me.btnPointGraphic.TabIndex = 23
        Me.btnPointGraphic.UseVisualStyleBackColor = True
        Me.btnPointGraphic.Visible = False
        '
        'txtRollOverSize
        '
        Me.txtRollOverSize.Location = New System.Drawing.Point(148, 195)
        Me.txtRollOverSize.Name = "txtRollOverSize"
        Me.txtRollOverSize.Size = New System.Drawing.Size(48, 20)
        Me.txtRollOverSize.TabIndex = 4
        Me.txtRollOverSize.Visible = False
        '
        'txtSize
        '
        Me.txtSize.Location = New System.Drawing.Point(147, 87)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(49, 20)
        Me.txtSize.TabIndex = 2
        Me.txtSize.Visible = False
        '
        'lblRollOverSize
        '
        Me.lblRollOverSize.Location = New System.Drawing.Point(105, 195)
        Me.lblRollOverSize.Name = "lblRollOverSize"
        Me.lblRollOverSize.Size = New System.Drawing.Size(43, 17)
        Me.lblRollOverSize.TabIndex = 15
        Me.lblRollOverSize.Text = "Icon:"
        Me.lblRollOverSize.Visible = False
        '
        'lblTextSize
        '
        Me.lblTextSize.Location = New System.Drawing.Point(105, 88)
        Me.lblTextSize.Name = "lblTextSize"
        Me.lblTextSize.Size = New System.Drawing.Size(50, 17)
        Me.lblTextSize.TabIndex = 13
        Me.lblTextSize.Text = "Icon:"
        Me.lblTextSize.Visible = False
        '
        'btnRolloverColor
        '
        Me.btnRolloverColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRolloverColor.Location = New System.Drawing.Point(149, 218)
        Me.btnRolloverColor.Name = "btnRolloverColor"
        Me.btnRolloverColor.Size = New System.Drawing.Size(23, 19)
        Me.btnRolloverColor.TabIndex = 12
        Me.btnRolloverColor.Visible = False
        '
        'lblRolloverColor
        '
        Me.lblRolloverColor.Location = New System.Drawing.Point(105, 218)
        Me.lblRolloverColor.Name = "lblRolloverColor"
        Me.lblRolloverColor.Size = New System.Drawing.Size(37, 17)
        Me.lblRolloverColor.TabIndex = 11
        Me.lblRolloverColor.Text = "Color:"
        Me.lblRolloverColor.Visible = False
        '
        'lblSelectedPointStyle
        '
        Me.lblSelectedPointStyle.Location = New System.Drawing.Point(4, 88)
        Me.lblSelectedPointStyle.Name = "lblSelectedPointStyle"
        Me.lblSelectedPointStyle.Size = New System.Drawing.Size(50, 17)
        Me.lblSelectedPointStyle.TabIndex = 10
        Me.lblSelectedPointStyle.Text = "Style:"
        Me.lblSelectedPointStyle.Visible = False
        '
        'chkRollOver
        '
        Me.chkRollOver.Location = New System.Drawing.Point(7, 149)
        Me.chkRollOver.Name = "chkRollOver"
        Me.chkRollOver.Size = New System.Drawing.Size(154, 17)
        Me.chkRollOver.TabIndex = 1
        Me.chkRollOver.Text = "Create Label Rollover"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(201, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 18)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "Color:"
        Me.Label5.Visible = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(201, 171)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 17)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "Color:"
        Me.Label6.Visible = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkOrderFolders)
        Me.TabPage2.Controls.Add(Me.cboFolderField)
        Me.TabPage2.Controls.Add(Me.lblFolderField)
        Me.TabPage2.Controls.Add(Me.cboSnippet)
        Me.TabPage2.Controls.Add(Me.lblSnippet)
        Me.TabPage2.Controls.Add(Me.chkOrderByFeatureName)
        Me.TabPage2.Controls.Add(Me.grpSelectAttributes)
        Me.TabPage2.Controls.Add(Me.cboFeatureName)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(343, 326)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "GIS Data"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkOrderFolders
        '
        Me.chkOrderFolders.AutoSize = True
        Me.chkOrderFolders.Location = New System.Drawing.Point(176, 93)
        Me.chkOrderFolders.Name = "chkOrderFolders"
        Me.chkOrderFolders.Size = New System.Drawing.Size(89, 17)
        Me.chkOrderFolders.TabIndex = 9
        Me.chkOrderFolders.Text = "Order Folders"
        Me.chkOrderFolders.UseVisualStyleBackColor = True
        '
        'cboFolderField
        '
        Me.cboFolderField.Location = New System.Drawing.Point(84, 63)
        Me.cboFolderField.Name = "cboFolderField"
        Me.cboFolderField.Size = New System.Drawing.Size(173, 21)
        Me.cboFolderField.TabIndex = 7
        '
        'lblFolderField
        '
        Me.lblFolderField.Location = New System.Drawing.Point(9, 65)
        Me.lblFolderField.Name = "lblFolderField"
        Me.lblFolderField.Size = New System.Drawing.Size(77, 17)
        Me.lblFolderField.TabIndex = 8
        Me.lblFolderField.Text = "Folder Field:"
        '
        'cboSnippet
        '
        Me.cboSnippet.Location = New System.Drawing.Point(84, 35)
        Me.cboSnippet.Name = "cboSnippet"
        Me.cboSnippet.Size = New System.Drawing.Size(173, 21)
        Me.cboSnippet.TabIndex = 4
        '
        'lblSnippet
        '
        Me.lblSnippet.Location = New System.Drawing.Point(9, 37)
        Me.lblSnippet.Name = "lblSnippet"
        Me.lblSnippet.Size = New System.Drawing.Size(77, 17)
        Me.lblSnippet.TabIndex = 5
        Me.lblSnippet.Text = "Snippet Field:"
        '
        'chkOrderByFeatureName
        '
        Me.chkOrderByFeatureName.AutoSize = True
        Me.chkOrderByFeatureName.Location = New System.Drawing.Point(12, 93)
        Me.chkOrderByFeatureName.Name = "chkOrderByFeatureName"
        Me.chkOrderByFeatureName.Size = New System.Drawing.Size(137, 17)
        Me.chkOrderByFeatureName.TabIndex = 1
        Me.chkOrderByFeatureName.Text = "Order By Feature Name"
        Me.chkOrderByFeatureName.UseVisualStyleBackColor = True
        '
        'grpSelectAttributes
        '
        Me.grpSelectAttributes.Controls.Add(Me.btnEditAttributes)
        Me.grpSelectAttributes.Controls.Add(Me.btnUnselectAll2)
        Me.grpSelectAttributes.Controls.Add(Me.btnSelectAll2)
        Me.grpSelectAttributes.Controls.Add(Me.tvAttributes)
        Me.grpSelectAttributes.Location = New System.Drawing.Point(7, 116)
        Me.grpSelectAttributes.Name = "grpSelectAttributes"
        Me.grpSelectAttributes.Size = New System.Drawing.Size(330, 197)
        Me.grpSelectAttributes.TabIndex = 3
        Me.grpSelectAttributes.TabStop = False
        Me.grpSelectAttributes.Text = "Select Attributes to Write to KML"
        '
        'btnEditAttributes
        '
        Me.btnEditAttributes.Location = New System.Drawing.Point(126, 171)
        Me.btnEditAttributes.Name = "btnEditAttributes"
        Me.btnEditAttributes.Size = New System.Drawing.Size(90, 20)
        Me.btnEditAttributes.TabIndex = 6
        Me.btnEditAttributes.Text = "Advanced"
        Me.btnEditAttributes.UseVisualStyleBackColor = True
        Me.btnEditAttributes.Visible = False
        '
        'btnUnselectAll2
        '
        Me.btnUnselectAll2.Location = New System.Drawing.Point(249, 168)
        Me.btnUnselectAll2.Name = "btnUnselectAll2"
        Me.btnUnselectAll2.Size = New System.Drawing.Size(75, 23)
        Me.btnUnselectAll2.TabIndex = 14
        Me.btnUnselectAll2.Text = "UnSelect All"
        Me.btnUnselectAll2.UseVisualStyleBackColor = True
        '
        'btnSelectAll2
        '
        Me.btnSelectAll2.Location = New System.Drawing.Point(4, 168)
        Me.btnSelectAll2.Name = "btnSelectAll2"
        Me.btnSelectAll2.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectAll2.TabIndex = 13
        Me.btnSelectAll2.Text = "Select All"
        Me.btnSelectAll2.UseVisualStyleBackColor = True
        '
        'tvAttributes
        '
        Me.tvAttributes.CheckBoxes = True
        Me.tvAttributes.Location = New System.Drawing.Point(5, 13)
        Me.tvAttributes.Name = "tvAttributes"
        Me.tvAttributes.Size = New System.Drawing.Size(319, 149)
        Me.tvAttributes.TabIndex = 3
        '
        'cboFeatureName
        '
        Me.cboFeatureName.Location = New System.Drawing.Point(84, 6)
        Me.cboFeatureName.Name = "cboFeatureName"
        Me.cboFeatureName.Size = New System.Drawing.Size(173, 21)
        Me.cboFeatureName.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 17)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Name Field:"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnLoadTable)
        Me.TabPage4.Controls.Add(Me.btnShowSelected)
        Me.TabPage4.Controls.Add(Me.DataGrid1)
        Me.TabPage4.Controls.Add(Me.btnSearch)
        Me.TabPage4.Controls.Add(Me.btnZoomToSelected)
        Me.TabPage4.Controls.Add(Me.txtQueryString)
        Me.TabPage4.Controls.Add(Me.lblSearchFor)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(343, 326)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Query"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnLoadTable
        '
        Me.btnLoadTable.Location = New System.Drawing.Point(8, 5)
        Me.btnLoadTable.Name = "btnLoadTable"
        Me.btnLoadTable.Size = New System.Drawing.Size(200, 21)
        Me.btnLoadTable.TabIndex = 1
        Me.btnLoadTable.Text = "Load Attribute Table"
        '
        'btnShowSelected
        '
        Me.btnShowSelected.Enabled = False
        Me.btnShowSelected.Location = New System.Drawing.Point(9, 287)
        Me.btnShowSelected.Name = "btnShowSelected"
        Me.btnShowSelected.Size = New System.Drawing.Size(118, 25)
        Me.btnShowSelected.TabIndex = 3
        Me.btnShowSelected.Text = "Show Selected"
        '
        'DataGrid1
        '
        Me.DataGrid1.AllowSorting = False
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(7, 28)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.Size = New System.Drawing.Size(330, 254)
        Me.DataGrid1.TabIndex = 5
        '
        'btnSearch
        '
        Me.btnSearch.Enabled = False
        Me.btnSearch.Location = New System.Drawing.Point(223, 5)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(57, 21)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "Search"
        '
        'btnZoomToSelected
        '
        Me.btnZoomToSelected.Enabled = False
        Me.btnZoomToSelected.Location = New System.Drawing.Point(168, 287)
        Me.btnZoomToSelected.Name = "btnZoomToSelected"
        Me.btnZoomToSelected.Size = New System.Drawing.Size(112, 25)
        Me.btnZoomToSelected.TabIndex = 4
        Me.btnZoomToSelected.Text = "Zoom to Selected"
        '
        'txtQueryString
        '
        Me.txtQueryString.Location = New System.Drawing.Point(67, 8)
        Me.txtQueryString.Name = "txtQueryString"
        Me.txtQueryString.Size = New System.Drawing.Size(141, 20)
        Me.txtQueryString.TabIndex = 1
        Me.txtQueryString.Visible = False
        '
        'lblSearchFor
        '
        Me.lblSearchFor.Location = New System.Drawing.Point(7, 10)
        Me.lblSearchFor.Name = "lblSearchFor"
        Me.lblSearchFor.Size = New System.Drawing.Size(66, 18)
        Me.lblSearchFor.TabIndex = 0
        Me.lblSearchFor.Text = "Search For:"
        Me.lblSearchFor.Visible = False
        '
        'tabProjection
        '
        Me.tabProjection.Controls.Add(Me.grpFolderOptions)
        Me.tabProjection.Controls.Add(Me.txtProjection)
        Me.tabProjection.Controls.Add(Me.grpFeatureExportOptions)
        Me.tabProjection.Controls.Add(Me.GroupBoxGeoRss)
        Me.tabProjection.Location = New System.Drawing.Point(4, 22)
        Me.tabProjection.Name = "tabProjection"
        Me.tabProjection.Size = New System.Drawing.Size(343, 326)
        Me.tabProjection.TabIndex = 4
        Me.tabProjection.Text = "Options"
        Me.tabProjection.UseVisualStyleBackColor = True
        '
        'grpFolderOptions
        '
        Me.grpFolderOptions.Controls.Add(Me.chkFolderLocked)
        Me.grpFolderOptions.Controls.Add(Me.chkFolderOpen)
        Me.grpFolderOptions.Location = New System.Drawing.Point(6, 111)
        Me.grpFolderOptions.Name = "grpFolderOptions"
        Me.grpFolderOptions.Size = New System.Drawing.Size(331, 63)
        Me.grpFolderOptions.TabIndex = 29
        Me.grpFolderOptions.TabStop = False
        Me.grpFolderOptions.Text = "Folder Options"
        '
        'chkFolderLocked
        '
        Me.chkFolderLocked.AutoSize = True
        Me.chkFolderLocked.Location = New System.Drawing.Point(108, 29)
        Me.chkFolderLocked.Name = "chkFolderLocked"
        Me.chkFolderLocked.Size = New System.Drawing.Size(62, 17)
        Me.chkFolderLocked.TabIndex = 1
        Me.chkFolderLocked.Text = "Locked"
        Me.chkFolderLocked.UseVisualStyleBackColor = True
        '
        'chkFolderOpen
        '
        Me.chkFolderOpen.AutoSize = True
        Me.chkFolderOpen.Location = New System.Drawing.Point(17, 29)
        Me.chkFolderOpen.Name = "chkFolderOpen"
        Me.chkFolderOpen.Size = New System.Drawing.Size(52, 17)
        Me.chkFolderOpen.TabIndex = 0
        Me.chkFolderOpen.Text = "Open"
        Me.chkFolderOpen.UseVisualStyleBackColor = True
        '
        'txtProjection
        '
        Me.txtProjection.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtProjection.Location = New System.Drawing.Point(5, 281)
        Me.txtProjection.Multiline = True
        Me.txtProjection.Name = "txtProjection"
        Me.txtProjection.ReadOnly = True
        Me.txtProjection.Size = New System.Drawing.Size(332, 36)
        Me.txtProjection.TabIndex = 28
        '
        'grpFeatureExportOptions
        '
        Me.grpFeatureExportOptions.Controls.Add(Me.grpViewOptions)
        Me.grpFeatureExportOptions.Controls.Add(Me.rdoExportCurrentView)
        Me.grpFeatureExportOptions.Controls.Add(Me.rdoExportSelected)
        Me.grpFeatureExportOptions.Controls.Add(Me.rdoExportAll)
        Me.grpFeatureExportOptions.Location = New System.Drawing.Point(6, 3)
        Me.grpFeatureExportOptions.Name = "grpFeatureExportOptions"
        Me.grpFeatureExportOptions.Size = New System.Drawing.Size(331, 101)
        Me.grpFeatureExportOptions.TabIndex = 2
        Me.grpFeatureExportOptions.TabStop = False
        Me.grpFeatureExportOptions.Text = "Feature Export Options:"
        '
        'grpViewOptions
        '
        Me.grpViewOptions.Controls.Add(Me.rdoIntersects)
        Me.grpViewOptions.Controls.Add(Me.rdoWithin)
        Me.grpViewOptions.Location = New System.Drawing.Point(163, 16)
        Me.grpViewOptions.Name = "grpViewOptions"
        Me.grpViewOptions.Size = New System.Drawing.Size(144, 73)
        Me.grpViewOptions.TabIndex = 3
        Me.grpViewOptions.TabStop = False
        Me.grpViewOptions.Text = "Current View Options"
        Me.grpViewOptions.Visible = False
        '
        'rdoIntersects
        '
        Me.rdoIntersects.AutoSize = True
        Me.rdoIntersects.Checked = True
        Me.rdoIntersects.Location = New System.Drawing.Point(16, 43)
        Me.rdoIntersects.Name = "rdoIntersects"
        Me.rdoIntersects.Size = New System.Drawing.Size(71, 17)
        Me.rdoIntersects.TabIndex = 1
        Me.rdoIntersects.TabStop = True
        Me.rdoIntersects.Text = "Intersects"
        Me.rdoIntersects.UseVisualStyleBackColor = True
        '
        'rdoWithin
        '
        Me.rdoWithin.AutoSize = True
        Me.rdoWithin.Location = New System.Drawing.Point(16, 20)
        Me.rdoWithin.Name = "rdoWithin"
        Me.rdoWithin.Size = New System.Drawing.Size(104, 17)
        Me.rdoWithin.TabIndex = 0
        Me.rdoWithin.TabStop = True
        Me.rdoWithin.Text = "Competely within"
        Me.rdoWithin.UseVisualStyleBackColor = True
        '
        'rdoExportCurrentView
        '
        Me.rdoExportCurrentView.AutoSize = True
        Me.rdoExportCurrentView.Location = New System.Drawing.Point(7, 66)
        Me.rdoExportCurrentView.Name = "rdoExportCurrentView"
        Me.rdoExportCurrentView.Size = New System.Drawing.Size(118, 17)
        Me.rdoExportCurrentView.TabIndex = 2
        Me.rdoExportCurrentView.Text = "Export Current View"
        Me.rdoExportCurrentView.UseVisualStyleBackColor = True
        '
        'rdoExportSelected
        '
        Me.rdoExportSelected.AutoSize = True
        Me.rdoExportSelected.Location = New System.Drawing.Point(7, 43)
        Me.rdoExportSelected.Name = "rdoExportSelected"
        Me.rdoExportSelected.Size = New System.Drawing.Size(100, 17)
        Me.rdoExportSelected.TabIndex = 1
        Me.rdoExportSelected.Text = "Export Selected"
        Me.rdoExportSelected.UseVisualStyleBackColor = True
        '
        'rdoExportAll
        '
        Me.rdoExportAll.AutoSize = True
        Me.rdoExportAll.Checked = True
        Me.rdoExportAll.Location = New System.Drawing.Point(7, 20)
        Me.rdoExportAll.Name = "rdoExportAll"
        Me.rdoExportAll.Size = New System.Drawing.Size(69, 17)
        Me.rdoExportAll.TabIndex = 0
        Me.rdoExportAll.TabStop = True
        Me.rdoExportAll.Text = "Export All"
        Me.rdoExportAll.UseVisualStyleBackColor = True
        '
        'GroupBoxGeoRss
        '
        Me.GroupBoxGeoRss.Controls.Add(Me.txtGeoRSS)
        Me.GroupBoxGeoRss.Controls.Add(Me.chkRssExportAttributes)
        Me.GroupBoxGeoRss.Controls.Add(Me.chkRssExportDescription)
        Me.GroupBoxGeoRss.Location = New System.Drawing.Point(7, 180)
        Me.GroupBoxGeoRss.Name = "GroupBoxGeoRss"
        Me.GroupBoxGeoRss.Size = New System.Drawing.Size(330, 95)
        Me.GroupBoxGeoRss.TabIndex = 1
        Me.GroupBoxGeoRss.TabStop = False
        Me.GroupBoxGeoRss.Text = "GeoRSS Options:"
        '
        'txtGeoRSS
        '
        Me.txtGeoRSS.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtGeoRSS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtGeoRSS.Location = New System.Drawing.Point(6, 43)
        Me.txtGeoRSS.Multiline = True
        Me.txtGeoRSS.Name = "txtGeoRSS"
        Me.txtGeoRSS.ReadOnly = True
        Me.txtGeoRSS.Size = New System.Drawing.Size(318, 45)
        Me.txtGeoRSS.TabIndex = 3
        Me.txtGeoRSS.Text = "Note: GeoRSS output is experimental.  It only works wth simple points and lines t" & _
            "hat are not sorted.  The Snippet field is used for the GeoRSS Link Field."
        '
        'chkRssExportAttributes
        '
        Me.chkRssExportAttributes.AutoSize = True
        Me.chkRssExportAttributes.Location = New System.Drawing.Point(162, 21)
        Me.chkRssExportAttributes.Name = "chkRssExportAttributes"
        Me.chkRssExportAttributes.Size = New System.Drawing.Size(124, 17)
        Me.chkRssExportAttributes.TabIndex = 1
        Me.chkRssExportAttributes.Text = "Export GIS Attributes"
        Me.chkRssExportAttributes.UseVisualStyleBackColor = True
        '
        'chkRssExportDescription
        '
        Me.chkRssExportDescription.AutoSize = True
        Me.chkRssExportDescription.Location = New System.Drawing.Point(17, 21)
        Me.chkRssExportDescription.Name = "chkRssExportDescription"
        Me.chkRssExportDescription.Size = New System.Drawing.Size(112, 17)
        Me.chkRssExportDescription.TabIndex = 0
        Me.chkRssExportDescription.Text = "Export Description"
        Me.chkRssExportDescription.UseVisualStyleBackColor = True
        '
        'tabBalloon
        '
        Me.tabBalloon.Controls.Add(Me.grpTemplates)
        Me.tabBalloon.Controls.Add(Me.grpSelectedTemplate)
        Me.tabBalloon.Location = New System.Drawing.Point(4, 22)
        Me.tabBalloon.Name = "tabBalloon"
        Me.tabBalloon.Size = New System.Drawing.Size(343, 326)
        Me.tabBalloon.TabIndex = 5
        Me.tabBalloon.Text = "Balloon"
        Me.tabBalloon.UseVisualStyleBackColor = True
        '
        'grpTemplates
        '
        Me.grpTemplates.Controls.Add(Me.btnSave)
        Me.grpTemplates.Controls.Add(Me.btnReset)
        Me.grpTemplates.Controls.Add(Me.txtAdditionalInfoUrl)
        Me.grpTemplates.Controls.Add(Me.Label8)
        Me.grpTemplates.Controls.Add(Me.txtHeaderUrl)
        Me.grpTemplates.Controls.Add(Me.lblHeaderUrl)
        Me.grpTemplates.Controls.Add(Me.txtOrgIconUrl)
        Me.grpTemplates.Controls.Add(Me.lblOrgIcon)
        Me.grpTemplates.Controls.Add(Me.txtOrgWebSite)
        Me.grpTemplates.Controls.Add(Me.Label7)
        Me.grpTemplates.Controls.Add(Me.txtOrganization)
        Me.grpTemplates.Controls.Add(Me.lblOrganization)
        Me.grpTemplates.Controls.Add(Me.lstTemplates)
        Me.grpTemplates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpTemplates.Location = New System.Drawing.Point(0, 57)
        Me.grpTemplates.Name = "grpTemplates"
        Me.grpTemplates.Size = New System.Drawing.Size(343, 269)
        Me.grpTemplates.TabIndex = 1
        Me.grpTemplates.TabStop = False
        Me.grpTemplates.Text = "Templates:"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(148, 18)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(89, 23)
        Me.btnSave.TabIndex = 13
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(241, 18)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(89, 23)
        Me.btnReset.TabIndex = 12
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'txtAdditionalInfoUrl
        '
        Me.txtAdditionalInfoUrl.Location = New System.Drawing.Point(151, 232)
        Me.txtAdditionalInfoUrl.Name = "txtAdditionalInfoUrl"
        Me.txtAdditionalInfoUrl.Size = New System.Drawing.Size(177, 20)
        Me.txtAdditionalInfoUrl.TabIndex = 11
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(148, 215)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 13)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Additional Information URL:"
        '
        'txtHeaderUrl
        '
        Me.txtHeaderUrl.Location = New System.Drawing.Point(151, 191)
        Me.txtHeaderUrl.Name = "txtHeaderUrl"
        Me.txtHeaderUrl.Size = New System.Drawing.Size(177, 20)
        Me.txtHeaderUrl.TabIndex = 9
        '
        'lblHeaderUrl
        '
        Me.lblHeaderUrl.AutoSize = True
        Me.lblHeaderUrl.Location = New System.Drawing.Point(148, 174)
        Me.lblHeaderUrl.Name = "lblHeaderUrl"
        Me.lblHeaderUrl.Size = New System.Drawing.Size(106, 13)
        Me.lblHeaderUrl.TabIndex = 8
        Me.lblHeaderUrl.Text = "Header Picture URL:"
        '
        'txtOrgIconUrl
        '
        Me.txtOrgIconUrl.Location = New System.Drawing.Point(151, 149)
        Me.txtOrgIconUrl.Name = "txtOrgIconUrl"
        Me.txtOrgIconUrl.Size = New System.Drawing.Size(177, 20)
        Me.txtOrgIconUrl.TabIndex = 7
        '
        'lblOrgIcon
        '
        Me.lblOrgIcon.AutoSize = True
        Me.lblOrgIcon.Location = New System.Drawing.Point(148, 132)
        Me.lblOrgIcon.Name = "lblOrgIcon"
        Me.lblOrgIcon.Size = New System.Drawing.Size(118, 13)
        Me.lblOrgIcon.TabIndex = 6
        Me.lblOrgIcon.Text = "Organization Icon URL:"
        '
        'txtOrgWebSite
        '
        Me.txtOrgWebSite.Location = New System.Drawing.Point(151, 108)
        Me.txtOrgWebSite.Name = "txtOrgWebSite"
        Me.txtOrgWebSite.Size = New System.Drawing.Size(177, 20)
        Me.txtOrgWebSite.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(148, 91)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(111, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Organization Website:"
        '
        'txtOrganization
        '
        Me.txtOrganization.Location = New System.Drawing.Point(151, 66)
        Me.txtOrganization.Name = "txtOrganization"
        Me.txtOrganization.Size = New System.Drawing.Size(177, 20)
        Me.txtOrganization.TabIndex = 3
        '
        'lblOrganization
        '
        Me.lblOrganization.AutoSize = True
        Me.lblOrganization.Location = New System.Drawing.Point(148, 49)
        Me.lblOrganization.Name = "lblOrganization"
        Me.lblOrganization.Size = New System.Drawing.Size(100, 13)
        Me.lblOrganization.TabIndex = 2
        Me.lblOrganization.Text = "Organization Name:"
        '
        'lstTemplates
        '
        Me.lstTemplates.FormattingEnabled = True
        Me.lstTemplates.Location = New System.Drawing.Point(6, 20)
        Me.lstTemplates.Name = "lstTemplates"
        Me.lstTemplates.Size = New System.Drawing.Size(135, 238)
        Me.lstTemplates.TabIndex = 0
        '
        'grpSelectedTemplate
        '
        Me.grpSelectedTemplate.Controls.Add(Me.lblSelectedTemplate)
        Me.grpSelectedTemplate.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpSelectedTemplate.Location = New System.Drawing.Point(0, 0)
        Me.grpSelectedTemplate.Name = "grpSelectedTemplate"
        Me.grpSelectedTemplate.Size = New System.Drawing.Size(343, 57)
        Me.grpSelectedTemplate.TabIndex = 0
        Me.grpSelectedTemplate.TabStop = False
        Me.grpSelectedTemplate.Text = "Selected Template:"
        '
        'lblSelectedTemplate
        '
        Me.lblSelectedTemplate.AutoSize = True
        Me.lblSelectedTemplate.Font = New System.Drawing.Font("Arial Unicode MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedTemplate.Location = New System.Drawing.Point(113, 22)
        Me.lblSelectedTemplate.Name = "lblSelectedTemplate"
        Me.lblSelectedTemplate.Size = New System.Drawing.Size(64, 21)
        Me.lblSelectedTemplate.TabIndex = 0
        Me.lblSelectedTemplate.Text = "default"
        '
        'ColumnContextMenu
        '
        Me.ColumnContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SortAscending, Me.SortDescending})
        '
        'SortAscending
        '
        Me.SortAscending.Index = 0
        Me.SortAscending.Text = "Sort Ascending"
        '
        'SortDescending
        '
        Me.SortDescending.Index = 1
        Me.SortDescending.Text = "Sort Descending"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "ctxmsc_cls.gif")
        Me.ImageList2.Images.SetKeyName(1, "earth.ico")
        Me.ImageList2.Images.SetKeyName(2, "kml_file.ico")
        Me.ImageList2.Images.SetKeyName(3, "ni_open_connected.png")
        Me.ImageList2.Images.SetKeyName(4, "ni_closed_connected.png")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton4, Me.ToolStripSeparator1, Me.btnExportDirectory, Me.ToolStripSeparator2, Me.btnGeoRss})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(356, 25)
        Me.ToolStrip1.TabIndex = 35
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "Save As KML"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton2.Text = "Load In GE"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton4.Text = "Load As NetworkLink"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnExportDirectory
        '
        Me.btnExportDirectory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExportDirectory.Image = CType(resources.GetObject("btnExportDirectory.Image"), System.Drawing.Image)
        Me.btnExportDirectory.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExportDirectory.Name = "btnExportDirectory"
        Me.btnExportDirectory.Size = New System.Drawing.Size(23, 22)
        Me.btnExportDirectory.Text = "Batch Export"
        Me.btnExportDirectory.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnGeoRss
        '
        Me.btnGeoRss.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGeoRss.Image = CType(resources.GetObject("btnGeoRss.Image"), System.Drawing.Image)
        Me.btnGeoRss.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGeoRss.Name = "btnGeoRss"
        Me.btnGeoRss.Size = New System.Drawing.Size(23, 22)
        Me.btnGeoRss.Text = "Export to GeoRSS"
        '
        'frmMapWin2KML
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(356, 395)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(0, 363)
        Me.Name = "frmMapWin2KML"
        Me.Text = "LorvoBex"
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.grpKmlOptions.ResumeLayout(False)
        Me.grpKmlOptions.PerformLayout()
        Me.grp3dOptions.ResumeLayout(False)
        Me.grp3dOptions.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpPointOptions.ResumeLayout(False)
        Me.grpPointOptions.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.grpSelectAttributes.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabProjection.ResumeLayout(False)
        Me.tabProjection.PerformLayout()
        Me.grpFolderOptions.ResumeLayout(False)
        Me.grpFolderOptions.PerformLayout()
        Me.grpFeatureExportOptions.ResumeLayout(False)
        Me.grpFeatureExportOptions.PerformLayout()
        Me.grpViewOptions.ResumeLayout(False)
        Me.grpViewOptions.PerformLayout()
        Me.GroupBoxGeoRss.ResumeLayout(False)
        Me.GroupBoxGeoRss.PerformLayout()
        Me.tabBalloon.ResumeLayout(False)
        Me.grpTemplates.ResumeLayout(False)
        Me.grpTemplates.PerformLayout()
        Me.grpSelectedTemplate.ResumeLayout(False)
        Me.grpSelectedTemplate.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
