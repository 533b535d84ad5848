<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainWindow2
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents frameModules As System.Windows.Forms.GroupBox
	Friend WithEvents frameCurrentModule As System.Windows.Forms.GroupBox
	Friend WithEvents pictWindowTopper As System.Windows.Forms.PictureBox
	Friend WithEvents picCurrentSettings As System.Windows.Forms.PictureBox
	Friend WithEvents grdModules As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
	Friend WithEvents cmdAbout As C1.Win.C1Input.C1Button
	Friend WithEvents cmdPrefs As C1.Win.C1Input.C1Button
	Friend WithEvents cmdHelp As C1.Win.C1Input.C1Button
	Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
	Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
	Friend WithEvents cmdApply As C1.Win.C1Input.C1Button
	Friend WithEvents frameHelp As System.Windows.Forms.GroupBox
	Friend WithEvents lblHotHelp As C1.Win.C1Input.C1TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainWindow2))
        Me.frameModules = New System.Windows.Forms.GroupBox()
        Me.grdModules = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.frameCurrentModule = New System.Windows.Forms.GroupBox()
        Me.picCurrentSettings = New System.Windows.Forms.PictureBox()
        Me.pictWindowTopper = New System.Windows.Forms.PictureBox()
        Me.cmdAbout = New C1.Win.C1Input.C1Button()
        Me.cmdPrefs = New C1.Win.C1Input.C1Button()
        Me.cmdHelp = New C1.Win.C1Input.C1Button()
        Me.cmdOk = New C1.Win.C1Input.C1Button()
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.cmdApply = New C1.Win.C1Input.C1Button()
        Me.frameHelp = New System.Windows.Forms.GroupBox()
        Me.lblHotHelp = New C1.Win.C1Input.C1TextBox()
        Me.frameModules.SuspendLayout()
        CType(Me.grdModules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameCurrentModule.SuspendLayout()
        CType(Me.picCurrentSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictWindowTopper, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAbout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdPrefs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdOk, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdApply, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameHelp.SuspendLayout()
        CType(Me.lblHotHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frameModules
        '
        Me.frameModules.Controls.Add(Me.grdModules)
        Me.frameModules.ForeColor = System.Drawing.Color.Black
        Me.frameModules.Location = New System.Drawing.Point(10, 77)
        Me.frameModules.Name = "frameModules"
        Me.frameModules.Size = New System.Drawing.Size(287, 484)
        Me.frameModules.TabIndex = 10
        Me.frameModules.TabStop = False
        Me.frameModules.Text = "Installed Add-Ins"
        '
        'grdModules
        '
        Me.grdModules.AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.flexResizeNone
        Me.grdModules.BackColorBkg = System.Drawing.SystemColors.InactiveCaption
        Me.grdModules.Cols = 4
        Me.grdModules.ColumnInfo = resources.GetString("grdModules.ColumnInfo")
        Me.grdModules.ColumnPickerInfo.SearchMode = C1.Win.C1FlexGrid.ColumnPickerSearchMode.Contains
        Me.grdModules.ColumnPickerInfo.ShowColumnMenuItem = False
        Me.grdModules.ColumnPickerInfo.ShowToolButton = False
        Me.grdModules.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.flexExSortShow
        Me.grdModules.ExtendLastCol = True
        Me.grdModules.FixedCols = 0
        Me.grdModules.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.grdModules.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.grdModules.GridColor = System.Drawing.Color.Black
        Me.grdModules.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.grdModules.GridLines = C1.Win.C1FlexGrid.Classic.GridStyleSettings.flexGridNone
        Me.grdModules.Location = New System.Drawing.Point(6, 18)
        Me.grdModules.Name = "grdModules"
        Me.grdModules.NodeClosedPicture = Nothing
        Me.grdModules.NodeOpenPicture = Nothing
        Me.grdModules.OutlineCol = -1
        Me.grdModules.Rows = 2
        Me.grdModules.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.grdModules.Size = New System.Drawing.Size(275, 459)
        Me.grdModules.StyleInfo = resources.GetString("grdModules.StyleInfo")
        Me.grdModules.TabIndex = 0
        Me.grdModules.TreeColor = System.Drawing.Color.DarkGray
        Me.grdModules.UseCompatibleTextRendering = False
        Me.grdModules.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'frameCurrentModule
        '
        Me.frameCurrentModule.AutoSize = True
        Me.frameCurrentModule.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.frameCurrentModule.Controls.Add(Me.picCurrentSettings)
        Me.frameCurrentModule.ForeColor = System.Drawing.Color.Black
        Me.frameCurrentModule.Location = New System.Drawing.Point(303, 77)
        Me.frameCurrentModule.Name = "frameCurrentModule"
        Me.frameCurrentModule.Size = New System.Drawing.Size(480, 410)
        Me.frameCurrentModule.TabIndex = 11
        Me.frameCurrentModule.TabStop = False
        Me.frameCurrentModule.Text = "Add-In Configuration"
        '
        'picCurrentSettings
        '
        Me.picCurrentSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.picCurrentSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picCurrentSettings.Location = New System.Drawing.Point(3, 16)
        Me.picCurrentSettings.Name = "picCurrentSettings"
        Me.picCurrentSettings.Size = New System.Drawing.Size(474, 391)
        Me.picCurrentSettings.TabIndex = 1
        Me.picCurrentSettings.TabStop = False
        '
        'pictWindowTopper
        '
        Me.pictWindowTopper.BackColor = System.Drawing.Color.DarkOrange
        Me.pictWindowTopper.Image = Global.BeldeVo.Resources.ElnetoSoftwareTopper3
        Me.pictWindowTopper.Location = New System.Drawing.Point(0, 0)
        Me.pictWindowTopper.Name = "pictWindowTopper"
        Me.pictWindowTopper.Size = New System.Drawing.Size(792, 71)
        Me.pictWindowTopper.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pictWindowTopper.TabIndex = 12
        Me.pictWindowTopper.TabStop = False
        '
        'cmdAbout
        '
        Me.cmdAbout.Location = New System.Drawing.Point(7, 568)
        Me.cmdAbout.Name = "cmdAbout"
        Me.cmdAbout.Size = New System.Drawing.Size(110, 25)
        Me.cmdAbout.TabIndex = 19
        Me.cmdAbout.Text = "About..."
        Me.cmdAbout.UseVisualStyleBackColor = True
        Me.cmdAbout.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdPrefs
        '
        Me.cmdPrefs.Location = New System.Drawing.Point(123, 568)
        Me.cmdPrefs.Name = "cmdPrefs"
        Me.cmdPrefs.Size = New System.Drawing.Size(110, 25)
        Me.cmdPrefs.TabIndex = 20
        Me.cmdPrefs.Text = "Options..."
        Me.cmdPrefs.UseVisualStyleBackColor = True
        Me.cmdPrefs.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(239, 567)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(110, 25)
        Me.cmdHelp.TabIndex = 21
        Me.cmdHelp.Text = "Help..."
        Me.cmdHelp.UseVisualStyleBackColor = True
        Me.cmdHelp.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(488, 568)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(90, 25)
        Me.cmdOk.TabIndex = 22
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        Me.cmdOk.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(587, 568)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.TabIndex = 23
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(686, 568)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(90, 25)
        Me.cmdApply.TabIndex = 24
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        Me.cmdApply.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frameHelp
        '
        Me.frameHelp.Controls.Add(Me.lblHotHelp)
        Me.frameHelp.Location = New System.Drawing.Point(303, 505)
        Me.frameHelp.Name = "frameHelp"
        Me.frameHelp.Size = New System.Drawing.Size(480, 56)
        Me.frameHelp.TabIndex = 25
        Me.frameHelp.TabStop = False
        '
        'lblHotHelp
        '
        Me.lblHotHelp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHotHelp.Location = New System.Drawing.Point(4, 11)
        Me.lblHotHelp.Multiline = True
        Me.lblHotHelp.Name = "lblHotHelp"
        Me.lblHotHelp.ReadOnly = True
        Me.lblHotHelp.Size = New System.Drawing.Size(473, 39)
        Me.lblHotHelp.TabIndex = 0
        Me.lblHotHelp.Tag = Nothing
        Me.lblHotHelp.Value = ""
        Me.lblHotHelp.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.lblHotHelp.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'frmMainWindow2
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(787, 596)
        Me.Controls.Add(Me.frameHelp)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdPrefs)
        Me.Controls.Add(Me.cmdAbout)
        Me.Controls.Add(Me.pictWindowTopper)
        Me.Controls.Add(Me.frameCurrentModule)
        Me.Controls.Add(Me.frameModules)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMainWindow2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration Window"
        Me.frameModules.ResumeLayout(False)
        CType(Me.grdModules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameCurrentModule.ResumeLayout(False)
        CType(Me.picCurrentSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictWindowTopper, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAbout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdPrefs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdOk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdApply, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameHelp.ResumeLayout(False)
        CType(Me.lblHotHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
