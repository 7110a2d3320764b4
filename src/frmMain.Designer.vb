Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
	Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
	Friend WithEvents btnConvert As System.Windows.Forms.Button
	Friend WithEvents DirTree As OME_TIFF_Converter.DirectoryTree
	Friend WithEvents DirTreeImgList As System.Windows.Forms.ImageList
	Friend WithEvents txtDirectory As System.Windows.Forms.TextBox
	Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
	Friend WithEvents lblSelectedDir As System.Windows.Forms.Label
	Friend WithEvents grpStatusDisplay As System.Windows.Forms.GroupBox
	Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
	Friend WithEvents mnuActions As System.Windows.Forms.MenuItem
	Friend WithEvents mnuConvert As System.Windows.Forms.MenuItem
	Friend WithEvents grpDirTree As System.Windows.Forms.GroupBox
	Friend WithEvents lblFileStatus As System.Windows.Forms.Label
	Friend WithEvents lblDirStatus As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
		Me.btnConvert = New System.Windows.Forms.Button
		Me.MainMenu = New System.Windows.Forms.MainMenu
		Me.mnuFile = New System.Windows.Forms.MenuItem
		Me.mnuOpen = New System.Windows.Forms.MenuItem
		Me.mnuExit = New System.Windows.Forms.MenuItem
		Me.mnuActions = New System.Windows.Forms.MenuItem
		Me.mnuConvert = New System.Windows.Forms.MenuItem
		Me.DirTree = New OME_TIFF_Converter.DirectoryTree
		Me.DirTreeImgList = New System.Windows.Forms.ImageList(Me.components)
		Me.txtDirectory = New System.Windows.Forms.TextBox
		Me.ProgressBar = New System.Windows.Forms.ProgressBar
		Me.lblFileStatus = New System.Windows.Forms.Label
		Me.lblSelectedDir = New System.Windows.Forms.Label
		Me.grpStatusDisplay = New System.Windows.Forms.GroupBox
		Me.lblDirStatus = New System.Windows.Forms.Label
		Me.grpDirTree = New System.Windows.Forms.GroupBox
		Me.grpStatusDisplay.SuspendLayout()
		Me.SuspendLayout()
		'
		'btnConvert
		'
		Me.btnConvert.Location = New System.Drawing.Point(392, 64)
		Me.btnConvert.Name = "btnConvert"
		Me.btnConvert.Size = New System.Drawing.Size(184, 32)
		Me.btnConvert.TabIndex = 1
		Me.btnConvert.Text = "Convert Files to OME-TIFF"
		'
		'MainMenu
		'
		Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuActions})
		'
		'mnuFile
		'
		Me.mnuFile.Index = 0
		Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpen, Me.mnuExit})
		Me.mnuFile.Text = "&File"
		'
		'mnuOpen
		'
		Me.mnuOpen.Index = 0
		Me.mnuOpen.Text = "&Open"
		'
		'mnuExit
		'
		Me.mnuExit.Index = 1
		Me.mnuExit.Text = "E&xit"
		'
		'mnuActions
		'
		Me.mnuActions.Index = 1
		Me.mnuActions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConvert})
		Me.mnuActions.Text = "&Actions"
		'
		'mnuConvert
		'
		Me.mnuConvert.Index = 0
		Me.mnuConvert.Text = "&Convert Files"
		'
		'DirTree
		'
		Me.DirTree.BackColor = System.Drawing.SystemColors.Window
		Me.DirTree.ImageList = Me.DirTreeImgList
		Me.DirTree.Location = New System.Drawing.Point(32, 40)
		Me.DirTree.Name = "DirTree"
		Me.DirTree.Size = New System.Drawing.Size(328, 272)
		Me.DirTree.TabIndex = 0
		'
		'DirTreeImgList
		'
		Me.DirTreeImgList.ImageSize = New System.Drawing.Size(16, 16)
		Me.DirTreeImgList.ImageStream = CType(resources.GetObject("DirTreeImgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.DirTreeImgList.TransparentColor = System.Drawing.Color.Transparent
		'
		'txtDirectory
		'
		Me.txtDirectory.Location = New System.Drawing.Point(16, 368)
		Me.txtDirectory.Name = "txtDirectory"
		Me.txtDirectory.Size = New System.Drawing.Size(560, 20)
		Me.txtDirectory.TabIndex = 6
		Me.txtDirectory.Text = ""
		'
		'ProgressBar
		'
		Me.ProgressBar.Location = New System.Drawing.Point(408, 296)
		Me.ProgressBar.Name = "ProgressBar"
		Me.ProgressBar.Size = New System.Drawing.Size(152, 16)
		Me.ProgressBar.TabIndex = 7
		Me.ProgressBar.Visible = False
		'
		'lblFileStatus
		'
		Me.lblFileStatus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.lblFileStatus.Location = New System.Drawing.Point(408, 280)
		Me.lblFileStatus.Name = "lblFileStatus"
		Me.lblFileStatus.Size = New System.Drawing.Size(152, 16)
		Me.lblFileStatus.TabIndex = 8
		'
		'lblSelectedDir
		'
		Me.lblSelectedDir.Location = New System.Drawing.Point(16, 344)
		Me.lblSelectedDir.Name = "lblSelectedDir"
		Me.lblSelectedDir.Size = New System.Drawing.Size(560, 16)
		Me.lblSelectedDir.TabIndex = 9
		Me.lblSelectedDir.Text = "Directory to convert:"
		'
		'grpStatusDisplay
		'
		Me.grpStatusDisplay.Controls.Add(Me.lblDirStatus)
		Me.grpStatusDisplay.Location = New System.Drawing.Point(392, 136)
		Me.grpStatusDisplay.Name = "grpStatusDisplay"
		Me.grpStatusDisplay.Size = New System.Drawing.Size(184, 192)
		Me.grpStatusDisplay.TabIndex = 10
		Me.grpStatusDisplay.TabStop = False
		Me.grpStatusDisplay.Text = "Status"
		'
		'lblDirStatus
		'
		Me.lblDirStatus.Location = New System.Drawing.Point(16, 16)
		Me.lblDirStatus.Name = "lblDirStatus"
		Me.lblDirStatus.Size = New System.Drawing.Size(152, 120)
		Me.lblDirStatus.TabIndex = 0
		'
		'grpDirTree
		'
		Me.grpDirTree.Location = New System.Drawing.Point(16, 16)
		Me.grpDirTree.Name = "grpDirTree"
		Me.grpDirTree.Size = New System.Drawing.Size(360, 312)
		Me.grpDirTree.TabIndex = 11
		Me.grpDirTree.TabStop = False
		Me.grpDirTree.Text = "Select the image directory"
		'
		'frmMain
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(590, 409)
		Me.Controls.Add(Me.lblSelectedDir)
		Me.Controls.Add(Me.lblFileStatus)
		Me.Controls.Add(Me.ProgressBar)
		Me.Controls.Add(Me.txtDirectory)
		Me.Controls.Add(Me.DirTree)
		Me.Controls.Add(Me.btnConvert)
		Me.Controls.Add(Me.grpStatusDisplay)
		Me.Controls.Add(Me.grpDirTree)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Menu = Me.MainMenu
		Me.Name = "frmMain"
		Me.Text = "Prairie View OME-TIFF Conversion Utility"
		Me.grpStatusDisplay.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
