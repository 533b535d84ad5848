<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIncompatibleAddInsWarning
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblYouPerform As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents lblQuickTextHotkeys As System.Windows.Forms.Label
	Public WithEvents lblInsertDateTime As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'**NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIncompatibleAddInsWarning))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.lblYouPerform = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.lblQuickTextHotkeys = New System.Windows.Forms.Label
		Me.lblInsertDateTime = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.cmdExit = New C1.Win.C1Input.C1Button
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.Frame1.Controls.Add(Me.lblYouPerform)
		Me.Frame1.Controls.Add(Me.Label4)
		Me.Frame1.Controls.Add(Me.Label3)
		Me.Frame1.Controls.Add(Me.lblQuickTextHotkeys)
		Me.Frame1.Controls.Add(Me.lblInsertDateTime)
		Me.Frame1.Controls.Add(Me.Label1)
		Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(14, 16)
		Me.Frame1.Margin = New System.Windows.Forms.Padding(2)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(341, 197)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "Compatibility Warning"
		'
		'lblYouPerform
		'
		Me.lblYouPerform.AutoSize = True
		Me.lblYouPerform.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.lblYouPerform.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblYouPerform.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblYouPerform.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblYouPerform.Location = New System.Drawing.Point(23, 43)
		Me.lblYouPerform.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblYouPerform.Name = "lblYouPerform"
		Me.lblYouPerform.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblYouPerform.Size = New System.Drawing.Size(169, 14)
		Me.lblYouPerform.TabIndex = 7
		Me.lblYouPerform.Text = "You Perform (You Software, Inc.)"
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(7, 145)
		Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(293, 47)
		Me.Label4.TabIndex = 5
		Me.Label4.Text = "They can be uninstalled by exiting Outlook, then going to Control Panel...Add/Rem" & _
			"ove Programs.  Find the add-in in the list and select Remove."
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(6, 70)
		Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(314, 58)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = resources.GetString("Label3.Text")
		'
		'lblQuickTextHotkeys
		'
		Me.lblQuickTextHotkeys.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.lblQuickTextHotkeys.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblQuickTextHotkeys.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblQuickTextHotkeys.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblQuickTextHotkeys.Location = New System.Drawing.Point(23, 43)
		Me.lblQuickTextHotkeys.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblQuickTextHotkeys.Name = "lblQuickTextHotkeys"
		Me.lblQuickTextHotkeys.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblQuickTextHotkeys.Size = New System.Drawing.Size(134, 12)
		Me.lblQuickTextHotkeys.TabIndex = 3
		Me.lblQuickTextHotkeys.Text = "Quick Text Hotkeys (Elneto Software)"
		'
		'lblInsertDateTime
		'
		Me.lblInsertDateTime.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.lblInsertDateTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInsertDateTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInsertDateTime.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInsertDateTime.Location = New System.Drawing.Point(23, 43)
		Me.lblInsertDateTime.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblInsertDateTime.Name = "lblInsertDateTime"
		Me.lblInsertDateTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInsertDateTime.Size = New System.Drawing.Size(130, 11)
		Me.lblInsertDateTime.TabIndex = 2
		Me.lblInsertDateTime.Text = "Insert Date/Time (Elneto Software)"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(6, 21)
		Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(332, 14)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Elneto Software has detected the following incompatible add-in(s):"
		'
		'cmdExit
		'
		Me.cmdExit.AutoSize = True
		Me.cmdExit.Location = New System.Drawing.Point(274, 232)
		Me.cmdExit.Margin = New System.Windows.Forms.Padding(2)
		Me.cmdExit.Name = "cmdExit"
		Me.cmdExit.Size = New System.Drawing.Size(68, 23)
		Me.cmdExit.TabIndex = 1
		Me.cmdExit.Text = "Exit"
		Me.cmdExit.UseVisualStyleBackColor = True
		Me.cmdExit.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
		'
		'frmIncompatibleAddInsWarning
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoSize = True
		Me.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.ClientSize = New System.Drawing.Size(370, 261)
		Me.Controls.Add(Me.cmdExit)
		Me.Controls.Add(Me.Frame1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(4, 30)
		Me.Margin = New System.Windows.Forms.Padding(2)
		Me.Name = "frmIncompatibleAddInsWarning"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Elneto Software Add-ins"
		Me.Frame1.ResumeLayout(False)
		Me.Frame1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
#End Region 
End Class
