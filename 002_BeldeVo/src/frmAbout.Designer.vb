<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents lblKB As System.Windows.Forms.Label
	Public WithEvents lblSupportLine2 As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents txtUpdateFrequencyInDays As System.Windows.Forms.TextBox
	Public WithEvents chkAutoUpdates As System.Windows.Forms.CheckBox
	Public WithEvents lblDays As System.Windows.Forms.Label
	Public WithEvents lblLastCheckStr As System.Windows.Forms.Label
	Public WithEvents lblLastCheck As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents pictWindowTopper As System.Windows.Forms.PictureBox
	Public WithEvents lblEngineVersionNumber As System.Windows.Forms.Label
	Public WithEvents lblEngineVersion As System.Windows.Forms.Label
	Public WithEvents lblTitle As System.Windows.Forms.Label
	Public WithEvents lblDisclaimer As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblKBLink = New System.Windows.Forms.LinkLabel()
        Me.Frame4 = New System.Windows.Forms.GroupBox()
        Me.txtDetails = New C1.Win.C1Input.C1TextBox()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.lblKB = New System.Windows.Forms.Label()
        Me.lblSupportLine2 = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.cmdCheckNow = New C1.Win.C1Input.C1Button()
        Me.txtUpdateFrequencyInDays = New System.Windows.Forms.TextBox()
        Me.chkAutoUpdates = New System.Windows.Forms.CheckBox()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.lblLastCheckStr = New System.Windows.Forms.Label()
        Me.lblLastCheck = New System.Windows.Forms.Label()
        Me.pictWindowTopper = New System.Windows.Forms.PictureBox()
        Me.lblEngineVersionNumber = New System.Windows.Forms.Label()
        Me.lblEngineVersion = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblDisclaimer = New System.Windows.Forms.Label()
        Me.cmdPrivacyPolicy = New C1.Win.C1Input.C1Button()
        Me.cmdOK = New C1.Win.C1Input.C1Button()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.cmdViewReadMe = New C1.Win.C1Input.C1Button()
        Me.Frame4.SuspendLayout()
        CType(Me.txtDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.cmdCheckNow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictWindowTopper, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdPrivacyPolicy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame3.SuspendLayout()
        CType(Me.cmdViewReadMe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblKBLink
        '
        Me.lblKBLink.AutoSize = True
        Me.lblKBLink.Location = New System.Drawing.Point(63, 54)
        Me.lblKBLink.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKBLink.Name = "lblKBLink"
        Me.lblKBLink.Size = New System.Drawing.Size(191, 14)
        Me.lblKBLink.TabIndex = 26
        Me.lblKBLink.TabStop = True
        Me.lblKBLink.Text = "https://www.ElnetoSoftware.com/KB"
        Me.ToolTip1.SetToolTip(Me.lblKBLink, "Knowledge Base Help")
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Frame4.Controls.Add(Me.txtDetails)
        Me.Frame4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame4.Location = New System.Drawing.Point(375, 78)
        Me.Frame4.Margin = New System.Windows.Forms.Padding(2)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(296, 304)
        Me.Frame4.TabIndex = 18
        Me.Frame4.TabStop = False
        Me.Frame4.Text = "Versions"
        '
        'txtDetails
        '
        Me.txtDetails.AutoSize = False
        Me.txtDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDetails.Location = New System.Drawing.Point(6, 14)
        Me.txtDetails.Margin = New System.Windows.Forms.Padding(2)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ReadOnly = True
        Me.txtDetails.Size = New System.Drawing.Size(278, 275)
        Me.txtDetails.TabIndex = 0
        Me.txtDetails.Tag = Nothing
        Me.txtDetails.VisualStyle = CType(2, C1.Win.C1Input.VisualStyle)
        Me.txtDetails.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Frame2.Controls.Add(Me.lblKBLink)
        Me.Frame2.Controls.Add(Me.lblKB)
        Me.Frame2.Controls.Add(Me.lblSupportLine2)
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(14, 201)
        Me.Frame2.Margin = New System.Windows.Forms.Padding(2)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(341, 88)
        Me.Frame2.TabIndex = 9
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Support"
        '
        'lblKB
        '
        Me.lblKB.AutoSize = True
        Me.lblKB.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblKB.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKB.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKB.Location = New System.Drawing.Point(11, 54)
        Me.lblKB.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKB.Name = "lblKB"
        Me.lblKB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKB.Size = New System.Drawing.Size(48, 14)
        Me.lblKB.TabIndex = 22
        Me.lblKB.Text = "Support:"
        '
        'lblSupportLine2
        '
        Me.lblSupportLine2.AutoSize = True
        Me.lblSupportLine2.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblSupportLine2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSupportLine2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSupportLine2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSupportLine2.Location = New System.Drawing.Point(11, 27)
        Me.lblSupportLine2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSupportLine2.Name = "lblSupportLine2"
        Me.lblSupportLine2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSupportLine2.Size = New System.Drawing.Size(211, 14)
        Me.lblSupportLine2.TabIndex = 10
        Me.lblSupportLine2.Text = "Email: TechSupport@ElnetoSoftware.com"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Frame1.Controls.Add(Me.cmdCheckNow)
        Me.Frame1.Controls.Add(Me.txtUpdateFrequencyInDays)
        Me.Frame1.Controls.Add(Me.chkAutoUpdates)
        Me.Frame1.Controls.Add(Me.lblDays)
        Me.Frame1.Controls.Add(Me.lblLastCheckStr)
        Me.Frame1.Controls.Add(Me.lblLastCheck)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(14, 117)
        Me.Frame1.Margin = New System.Windows.Forms.Padding(2)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(341, 81)
        Me.Frame1.TabIndex = 5
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Updates"
        '
        'cmdCheckNow
        '
        Me.cmdCheckNow.AutoSize = True
        Me.cmdCheckNow.Location = New System.Drawing.Point(13, 19)
        Me.cmdCheckNow.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdCheckNow.Name = "cmdCheckNow"
        Me.cmdCheckNow.Size = New System.Drawing.Size(118, 24)
        Me.cmdCheckNow.TabIndex = 22
        Me.cmdCheckNow.Text = "Check For Updates..."
        Me.cmdCheckNow.UseVisualStyleBackColor = True
        Me.cmdCheckNow.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        '
        'txtUpdateFrequencyInDays
        '
        Me.txtUpdateFrequencyInDays.AcceptsReturn = True
        Me.txtUpdateFrequencyInDays.BackColor = System.Drawing.SystemColors.Window
        Me.txtUpdateFrequencyInDays.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUpdateFrequencyInDays.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUpdateFrequencyInDays.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUpdateFrequencyInDays.Location = New System.Drawing.Point(183, 46)
        Me.txtUpdateFrequencyInDays.Margin = New System.Windows.Forms.Padding(2)
        Me.txtUpdateFrequencyInDays.MaxLength = 0
        Me.txtUpdateFrequencyInDays.Name = "txtUpdateFrequencyInDays"
        Me.txtUpdateFrequencyInDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUpdateFrequencyInDays.Size = New System.Drawing.Size(24, 20)
        Me.txtUpdateFrequencyInDays.TabIndex = 20
        Me.txtUpdateFrequencyInDays.Text = "7"
        '
        'chkAutoUpdates
        '
        Me.chkAutoUpdates.AutoSize = True
        Me.chkAutoUpdates.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.chkAutoUpdates.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoUpdates.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoUpdates.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoUpdates.Location = New System.Drawing.Point(12, 47)
        Me.chkAutoUpdates.Margin = New System.Windows.Forms.Padding(2)
        Me.chkAutoUpdates.Name = "chkAutoUpdates"
        Me.chkAutoUpdates.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoUpdates.Size = New System.Drawing.Size(171, 18)
        Me.chkAutoUpdates.TabIndex = 6
        Me.chkAutoUpdates.Text = "Auto check for updates every"
        Me.chkAutoUpdates.UseVisualStyleBackColor = False
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDays.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDays.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDays.Location = New System.Drawing.Point(209, 48)
        Me.lblDays.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDays.Size = New System.Drawing.Size(31, 14)
        Me.lblDays.TabIndex = 21
        Me.lblDays.Text = "days"
        '
        'lblLastCheckStr
        '
        Me.lblLastCheckStr.AutoSize = True
        Me.lblLastCheckStr.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblLastCheckStr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastCheckStr.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastCheckStr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastCheckStr.Location = New System.Drawing.Point(157, 25)
        Me.lblLastCheckStr.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLastCheckStr.Name = "lblLastCheckStr"
        Me.lblLastCheckStr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLastCheckStr.Size = New System.Drawing.Size(64, 14)
        Me.lblLastCheckStr.TabIndex = 8
        Me.lblLastCheckStr.Text = "Last Check:"
        Me.lblLastCheckStr.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLastCheck
        '
        Me.lblLastCheck.AutoSize = True
        Me.lblLastCheck.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblLastCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastCheck.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLastCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastCheck.Location = New System.Drawing.Point(222, 25)
        Me.lblLastCheck.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLastCheck.Name = "lblLastCheck"
        Me.lblLastCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLastCheck.Size = New System.Drawing.Size(36, 14)
        Me.lblLastCheck.TabIndex = 7
        Me.lblLastCheck.Text = "Never"
        '
        'pictWindowTopper
        '
        Me.pictWindowTopper.BackColor = System.Drawing.SystemColors.Control
        Me.pictWindowTopper.Cursor = System.Windows.Forms.Cursors.Default
        Me.pictWindowTopper.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pictWindowTopper.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pictWindowTopper.Image = CType(resources.GetObject("pictWindowTopper.Image"), System.Drawing.Image)
        Me.pictWindowTopper.Location = New System.Drawing.Point(0, 0)
        Me.pictWindowTopper.Margin = New System.Windows.Forms.Padding(2)
        Me.pictWindowTopper.Name = "pictWindowTopper"
        Me.pictWindowTopper.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pictWindowTopper.Size = New System.Drawing.Size(719, 60)
        Me.pictWindowTopper.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictWindowTopper.TabIndex = 4
        Me.pictWindowTopper.TabStop = False
        '
        'lblEngineVersionNumber
        '
        Me.lblEngineVersionNumber.AutoSize = True
        Me.lblEngineVersionNumber.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblEngineVersionNumber.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEngineVersionNumber.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEngineVersionNumber.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEngineVersionNumber.Location = New System.Drawing.Point(184, 95)
        Me.lblEngineVersionNumber.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEngineVersionNumber.Name = "lblEngineVersionNumber"
        Me.lblEngineVersionNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEngineVersionNumber.Size = New System.Drawing.Size(58, 14)
        Me.lblEngineVersionNumber.TabIndex = 24
        Me.lblEngineVersionNumber.Text = "2.0.0.4231"
        '
        'lblEngineVersion
        '
        Me.lblEngineVersion.AutoSize = True
        Me.lblEngineVersion.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblEngineVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEngineVersion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEngineVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEngineVersion.Location = New System.Drawing.Point(93, 95)
        Me.lblEngineVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEngineVersion.Name = "lblEngineVersion"
        Me.lblEngineVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEngineVersion.Size = New System.Drawing.Size(96, 14)
        Me.lblEngineVersion.TabIndex = 13
        Me.lblEngineVersion.Text = "Engine Version: "
        Me.lblEngineVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(77, 70)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(212, 24)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Elneto Software Add-Ins"
        '
        'lblDisclaimer
        '
        Me.lblDisclaimer.AutoSize = True
        Me.lblDisclaimer.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblDisclaimer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDisclaimer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisclaimer.ForeColor = System.Drawing.Color.Black
        Me.lblDisclaimer.Location = New System.Drawing.Point(49, 353)
        Me.lblDisclaimer.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDisclaimer.Name = "lblDisclaimer"
        Me.lblDisclaimer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDisclaimer.Size = New System.Drawing.Size(296, 14)
        Me.lblDisclaimer.TabIndex = 2
        Me.lblDisclaimer.Text = "Copyright © 2026 Elneto Software, Inc. All rights reserved. "
        '
        'cmdPrivacyPolicy
        '
        Me.cmdPrivacyPolicy.AutoSize = True
        Me.cmdPrivacyPolicy.Location = New System.Drawing.Point(109, 380)
        Me.cmdPrivacyPolicy.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdPrivacyPolicy.Name = "cmdPrivacyPolicy"
        Me.cmdPrivacyPolicy.Size = New System.Drawing.Size(139, 23)
        Me.cmdPrivacyPolicy.TabIndex = 26
        Me.cmdPrivacyPolicy.Text = "Privacy Policy..."
        Me.cmdPrivacyPolicy.UseVisualStyleBackColor = True
        Me.cmdPrivacyPolicy.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.Location = New System.Drawing.Point(559, 398)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 24)
        Me.cmdOK.TabIndex = 27
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Frame3.Controls.Add(Me.cmdViewReadMe)
        Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(14, 293)
        Me.Frame3.Margin = New System.Windows.Forms.Padding(2)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(341, 55)
        Me.Frame3.TabIndex = 28
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "ReadMe"
        '
        'cmdViewReadMe
        '
        Me.cmdViewReadMe.AutoSize = True
        Me.cmdViewReadMe.Location = New System.Drawing.Point(95, 17)
        Me.cmdViewReadMe.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdViewReadMe.Name = "cmdViewReadMe"
        Me.cmdViewReadMe.Size = New System.Drawing.Size(96, 24)
        Me.cmdViewReadMe.TabIndex = 1
        Me.cmdViewReadMe.Text = "View Readme..."
        Me.cmdViewReadMe.UseVisualStyleBackColor = True
        Me.cmdViewReadMe.VisualStyleBaseStyle = CType(2, C1.Win.C1Input.VisualStyle)
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.ClientSize = New System.Drawing.Size(722, 431)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdPrivacyPolicy)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.pictWindowTopper)
        Me.Controls.Add(Me.lblEngineVersionNumber)
        Me.Controls.Add(Me.lblEngineVersion)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblDisclaimer)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(64, 205)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAbout"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About Elneto Software Add-Ins"
        Me.Frame4.ResumeLayout(False)
        CType(Me.txtDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.cmdCheckNow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictWindowTopper, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdPrivacyPolicy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        CType(Me.cmdViewReadMe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents lblKBLink As System.Windows.Forms.LinkLabel
	Friend WithEvents txtDetails As C1.Win.C1Input.C1TextBox
    Friend WithEvents cmdPrivacyPolicy As C1.Win.C1Input.C1Button
    Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCheckNow As C1.Win.C1Input.C1Button
    Public WithEvents Frame3 As GroupBox
    Friend WithEvents cmdViewReadMe As C1.Win.C1Input.C1Button
#End Region
End Class
