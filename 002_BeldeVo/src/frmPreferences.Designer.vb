<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPreferences
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdViewQueue As C1.Win.C1Input.C1Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudSharedMailboxInterval As NumericUpDown
    Public WithEvents chkUseNativeOutlookPickFolders As CheckBox
    Public WithEvents chkAllowBackPropagation As System.Windows.Forms.CheckBox
    Public WithEvents chkShowToolbarTitles As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAppDataFolder As C1.Win.C1Input.C1Button
    Friend WithEvents txtAppDataFolder As C1.Win.C1Input.C1TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdSendToSupport As C1.Win.C1Input.C1Button
    Friend WithEvents cmdChooseLogFile As C1.Win.C1Input.C1Button
    Friend WithEvents txtLogFilePathName As C1.Win.C1Input.C1TextBox
    Public WithEvents chkLogFileWanted As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As C1.Win.C1Input.C1Button
    Friend WithEvents cmbThemePicker As C1.Win.C1Themes.C1ThemePicker
    'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPreferences))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdApply = New C1.Win.C1Input.C1Button
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.cmdViewQueue = New C1.Win.C1Input.C1Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.nudSharedMailboxInterval = New System.Windows.Forms.NumericUpDown
        Me.chkUseNativeOutlookPickFolders = New System.Windows.Forms.CheckBox
        Me.chkAllowBackPropagation = New System.Windows.Forms.CheckBox
        Me.chkShowToolbarTitles = New System.Windows.Forms.CheckBox
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.cmdAppDataFolder = New C1.Win.C1Input.C1Button
        Me.txtAppDataFolder = New C1.Win.C1Input.C1TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.cmdSendToSupport = New C1.Win.C1Input.C1Button
        Me.cmdChooseLogFile = New C1.Win.C1Input.C1Button
        Me.txtLogFilePathName = New C1.Win.C1Input.C1TextBox
        Me.chkLogFileWanted = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder
        Me.cmdOK = New C1.Win.C1Input.C1Button
        Me.cmdCancel = New C1.Win.C1Input.C1Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbThemePicker = New C1.Win.C1Themes.C1ThemePicker
        CType(Me.cmdApply, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame3.SuspendLayout()
        CType(Me.cmdViewQueue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSharedMailboxInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        CType(Me.cmdAppDataFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAppDataFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.cmdSendToSupport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdChooseLogFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLogFilePathName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.cmbThemePicker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdApply
        '
        Me.cmdApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.Location = New System.Drawing.Point(269, 17)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(90, 25)
        Me.cmdApply.TabIndex = 25
        Me.cmdApply.Text = "Apply"
        Me.ToolTip1.SetToolTip(Me.cmdApply, "Applies theme to add-ins")
        Me.cmdApply.UseVisualStyleBackColor = True
        Me.cmdApply.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'Frame3
        '
        Me.Frame3.Controls.Add(Me.cmdViewQueue)
        Me.Frame3.Controls.Add(Me.Label3)
        Me.Frame3.Controls.Add(Me.nudSharedMailboxInterval)
        Me.Frame3.Controls.Add(Me.chkUseNativeOutlookPickFolders)
        Me.Frame3.Controls.Add(Me.chkAllowBackPropagation)
        Me.Frame3.Controls.Add(Me.chkShowToolbarTitles)
        Me.Frame3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.Location = New System.Drawing.Point(4, 5)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(539, 94)
        Me.Frame3.TabIndex = 0
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Viewing Options"
        '
        'cmdViewQueue
        '
        Me.cmdViewQueue.Location = New System.Drawing.Point(431, 19)
        Me.cmdViewQueue.Name = "cmdViewQueue"
        Me.cmdViewQueue.Size = New System.Drawing.Size(100, 25)
        Me.cmdViewQueue.TabIndex = 33
        Me.cmdViewQueue.Text = "View Queue..."
        Me.cmdViewQueue.UseVisualStyleBackColor = True
        Me.cmdViewQueue.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(307, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 13)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "seconds"
        '
        'nudSharedMailboxInterval
        '
        Me.nudSharedMailboxInterval.Location = New System.Drawing.Point(267, 26)
        Me.nudSharedMailboxInterval.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudSharedMailboxInterval.Name = "nudSharedMailboxInterval"
        Me.nudSharedMailboxInterval.Size = New System.Drawing.Size(38, 20)
        Me.nudSharedMailboxInterval.TabIndex = 31
        Me.nudSharedMailboxInterval.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'chkUseNativeOutlookPickFolders
        '
        Me.chkUseNativeOutlookPickFolders.AutoSize = True
        Me.chkUseNativeOutlookPickFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUseNativeOutlookPickFolders.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseNativeOutlookPickFolders.Location = New System.Drawing.Point(12, 55)
        Me.chkUseNativeOutlookPickFolders.Name = "chkUseNativeOutlookPickFolders"
        Me.chkUseNativeOutlookPickFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkUseNativeOutlookPickFolders.Size = New System.Drawing.Size(242, 17)
        Me.chkUseNativeOutlookPickFolders.TabIndex = 28
        Me.chkUseNativeOutlookPickFolders.Text = "Use native Outlook function to choose folders"
        Me.chkUseNativeOutlookPickFolders.UseVisualStyleBackColor = False
        '
        'chkAllowBackPropagation
        '
        Me.chkAllowBackPropagation.AutoSize = True
        Me.chkAllowBackPropagation.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAllowBackPropagation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllowBackPropagation.Location = New System.Drawing.Point(12, 27)
        Me.chkAllowBackPropagation.Name = "chkAllowBackPropagation"
        Me.chkAllowBackPropagation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAllowBackPropagation.Size = New System.Drawing.Size(248, 17)
        Me.chkAllowBackPropagation.TabIndex = 26
        Me.chkAllowBackPropagation.Text = "Allow shared mailbox processing checks every "
        Me.chkAllowBackPropagation.UseVisualStyleBackColor = False
        '
        'chkShowToolbarTitles
        '
        Me.chkShowToolbarTitles.AutoSize = True
        Me.chkShowToolbarTitles.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowToolbarTitles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowToolbarTitles.Location = New System.Drawing.Point(240, 7)
        Me.chkShowToolbarTitles.Name = "chkShowToolbarTitles"
        Me.chkShowToolbarTitles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowToolbarTitles.Size = New System.Drawing.Size(185, 17)
        Me.chkShowToolbarTitles.TabIndex = 25
        Me.chkShowToolbarTitles.Text = "Show Titles for all tool bar buttons"
        Me.chkShowToolbarTitles.UseVisualStyleBackColor = False
        Me.chkShowToolbarTitles.Visible = False
        '
        'Frame2
        '
        Me.Frame2.Controls.Add(Me.cmdAppDataFolder)
        Me.Frame2.Controls.Add(Me.txtAppDataFolder)
        Me.Frame2.Controls.Add(Me.Label2)
        Me.Frame2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.Location = New System.Drawing.Point(4, 193)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(539, 71)
        Me.Frame2.TabIndex = 1
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Application Data Folder"
        '
        'cmdAppDataFolder
        '
        Me.cmdAppDataFolder.Location = New System.Drawing.Point(429, 31)
        Me.cmdAppDataFolder.Name = "cmdAppDataFolder"
        Me.cmdAppDataFolder.Size = New System.Drawing.Size(100, 25)
        Me.cmdAppDataFolder.TabIndex = 7
        Me.cmdAppDataFolder.Text = "Choose..."
        Me.cmdAppDataFolder.UseVisualStyleBackColor = True
        Me.cmdAppDataFolder.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'txtAppDataFolder
        '
        Me.txtAppDataFolder.BackColor = System.Drawing.SystemColors.Window
        Me.txtAppDataFolder.BorderColor = System.Drawing.SystemColors.WindowFrame
        Me.txtAppDataFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAppDataFolder.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(106, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(106, Byte), Integer))
        Me.txtAppDataFolder.ForeColor = System.Drawing.Color.White
        Me.txtAppDataFolder.Location = New System.Drawing.Point(13, 34)
        Me.txtAppDataFolder.Name = "txtAppDataFolder"
        Me.txtAppDataFolder.Size = New System.Drawing.Size(407, 18)
        Me.txtAppDataFolder.TabIndex = 9
        Me.txtAppDataFolder.Tag = Nothing
        Me.txtAppDataFolder.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(139, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Keep data files in this folder:"
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.cmdSendToSupport)
        Me.Frame1.Controls.Add(Me.cmdChooseLogFile)
        Me.Frame1.Controls.Add(Me.txtLogFilePathName)
        Me.Frame1.Controls.Add(Me.chkLogFileWanted)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.Location = New System.Drawing.Point(4, 270)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(539, 94)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Log File Options"
        '
        'cmdSendToSupport
        '
        Me.cmdSendToSupport.AutoSize = True
        Me.cmdSendToSupport.Location = New System.Drawing.Point(381, 23)
        Me.cmdSendToSupport.Name = "cmdSendToSupport"
        Me.cmdSendToSupport.Size = New System.Drawing.Size(149, 27)
        Me.cmdSendToSupport.TabIndex = 19
        Me.cmdSendToSupport.Text = "Send To Support..."
        Me.cmdSendToSupport.UseVisualStyleBackColor = True
        Me.cmdSendToSupport.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'cmdChooseLogFile
        '
        Me.cmdChooseLogFile.Location = New System.Drawing.Point(430, 54)
        Me.cmdChooseLogFile.Name = "cmdChooseLogFile"
        Me.cmdChooseLogFile.Size = New System.Drawing.Size(100, 25)
        Me.cmdChooseLogFile.TabIndex = 20
        Me.cmdChooseLogFile.Text = "Choose..."
        Me.cmdChooseLogFile.UseVisualStyleBackColor = True
        Me.cmdChooseLogFile.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'txtLogFilePathName
        '
        Me.txtLogFilePathName.BackColor = System.Drawing.SystemColors.Window
        Me.txtLogFilePathName.BorderColor = System.Drawing.SystemColors.WindowFrame
        Me.txtLogFilePathName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLogFilePathName.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(106, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(106, Byte), Integer))
        Me.txtLogFilePathName.ForeColor = System.Drawing.Color.White
        Me.txtLogFilePathName.Location = New System.Drawing.Point(14, 57)
        Me.txtLogFilePathName.Name = "txtLogFilePathName"
        Me.txtLogFilePathName.Size = New System.Drawing.Size(408, 18)
        Me.txtLogFilePathName.TabIndex = 22
        Me.txtLogFilePathName.Tag = Nothing
        Me.txtLogFilePathName.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'chkLogFileWanted
        '
        Me.chkLogFileWanted.AutoSize = True
        Me.chkLogFileWanted.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLogFileWanted.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLogFileWanted.Location = New System.Drawing.Point(9, 15)
        Me.chkLogFileWanted.Name = "chkLogFileWanted"
        Me.chkLogFileWanted.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLogFileWanted.Size = New System.Drawing.Size(155, 17)
        Me.chkLogFileWanted.TabIndex = 18
        Me.chkLogFileWanted.Text = "Enable writing to the log file"
        Me.chkLogFileWanted.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Write the log to:"
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Owner = Me
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(359, 370)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 25)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(453, 370)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbThemePicker)
        Me.GroupBox1.Controls.Add(Me.cmdApply)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(4, 115)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(539, 59)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Add-in Themes"
        '
        'cmbThemePicker
        '
        Me.cmbThemePicker.Location = New System.Drawing.Point(17, 20)
        Me.cmbThemePicker.Name = "cmbThemePicker"
        Me.cmbThemePicker.Size = New System.Drawing.Size(224, 18)
        Me.cmbThemePicker.TabIndex = 26
        '
        'frmPreferences
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(560, 409)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(229, 201)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPreferences"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "General Settings"
        CType(Me.cmdApply, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        CType(Me.cmdViewQueue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSharedMailboxInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        CType(Me.cmdAppDataFolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAppDataFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.cmdSendToSupport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdChooseLogFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLogFilePathName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdCancel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.cmbThemePicker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
