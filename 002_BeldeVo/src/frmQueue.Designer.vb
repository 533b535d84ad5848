<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQueue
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQueue))
        Me.DockingTabQueue = New C1.Win.C1Command.C1DockingTab()
        Me.TabPageQueue = New C1.Win.C1Command.C1DockingTabPage()
        Me.DataGridViewQueue = New System.Windows.Forms.DataGridView()
        Me.TabPageQueueHistory = New C1.Win.C1Command.C1DockingTabPage()
        Me.DataGridViewQueueHistory = New System.Windows.Forms.DataGridView()
        Me.TabPageAddinStatus = New C1.Win.C1Command.C1DockingTabPage()
        Me.DataGridViewAddinStatus = New System.Windows.Forms.DataGridView()
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DockingTabQueue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DockingTabQueue.SuspendLayout()
        Me.TabPageQueue.SuspendLayout()
        CType(Me.DataGridViewQueue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageQueueHistory.SuspendLayout()
        CType(Me.DataGridViewQueueHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageAddinStatus.SuspendLayout()
        CType(Me.DataGridViewAddinStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DockingTabQueue
        '
        Me.DockingTabQueue.Controls.Add(Me.TabPageQueue)
        Me.DockingTabQueue.Controls.Add(Me.TabPageQueueHistory)
        Me.DockingTabQueue.Controls.Add(Me.TabPageAddinStatus)
        Me.DockingTabQueue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DockingTabQueue.Location = New System.Drawing.Point(0, 0)
        Me.DockingTabQueue.Name = "DockingTabQueue"
        Me.DockingTabQueue.Size = New System.Drawing.Size(535, 314)
        Me.DockingTabQueue.TabIndex = 0
        Me.DockingTabQueue.TabsSpacing = 5
        Me.DockingTabQueue.TabTextAlignment = System.Drawing.StringAlignment.Near
        '
        'TabPageQueue
        '
        Me.TabPageQueue.Controls.Add(Me.DataGridViewQueue)
        Me.TabPageQueue.Location = New System.Drawing.Point(1, 24)
        Me.TabPageQueue.Name = "TabPageQueue"
        Me.TabPageQueue.Size = New System.Drawing.Size(533, 289)
        Me.TabPageQueue.TabIndex = 0
        Me.TabPageQueue.Text = "Queue"
        '
        'DataGridViewQueue
        '
        Me.DataGridViewQueue.AllowUserToAddRows = False
        Me.DataGridViewQueue.AllowUserToDeleteRows = False
        Me.DataGridViewQueue.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewQueue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewQueue.Location = New System.Drawing.Point(0, 0)
        Me.DataGridViewQueue.Name = "DataGridViewQueue"
        Me.DataGridViewQueue.ReadOnly = True
        Me.DataGridViewQueue.Size = New System.Drawing.Size(533, 289)
        Me.DataGridViewQueue.TabIndex = 0
        '
        'TabPageQueueHistory
        '
        Me.TabPageQueueHistory.CaptionText = "Queue History"
        Me.TabPageQueueHistory.Controls.Add(Me.DataGridViewQueueHistory)
        Me.TabPageQueueHistory.Location = New System.Drawing.Point(1, 24)
        Me.TabPageQueueHistory.Name = "TabPageQueueHistory"
        Me.TabPageQueueHistory.Size = New System.Drawing.Size(533, 289)
        Me.TabPageQueueHistory.TabIndex = 1
        Me.TabPageQueueHistory.Text = "Queue History"
        '
        'DataGridViewQueueHistory
        '
        Me.DataGridViewQueueHistory.AllowUserToAddRows = False
        Me.DataGridViewQueueHistory.AllowUserToDeleteRows = False
        Me.DataGridViewQueueHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewQueueHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewQueueHistory.Location = New System.Drawing.Point(0, 0)
        Me.DataGridViewQueueHistory.Name = "DataGridViewQueueHistory"
        Me.DataGridViewQueueHistory.ReadOnly = True
        Me.DataGridViewQueueHistory.Size = New System.Drawing.Size(533, 289)
        Me.DataGridViewQueueHistory.TabIndex = 0
        '
        'TabPageAddinStatus
        '
        Me.TabPageAddinStatus.Controls.Add(Me.DataGridViewAddinStatus)
        Me.TabPageAddinStatus.Location = New System.Drawing.Point(1, 24)
        Me.TabPageAddinStatus.Name = "TabPageAddinStatus"
        Me.TabPageAddinStatus.Size = New System.Drawing.Size(533, 289)
        Me.TabPageAddinStatus.TabIndex = 2
        Me.TabPageAddinStatus.Text = "Add-in Status"
        '
        'DataGridViewAddinStatus
        '
        Me.DataGridViewAddinStatus.AllowUserToAddRows = False
        Me.DataGridViewAddinStatus.AllowUserToDeleteRows = False
        Me.DataGridViewAddinStatus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewAddinStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewAddinStatus.Location = New System.Drawing.Point(0, 0)
        Me.DataGridViewAddinStatus.Name = "DataGridViewAddinStatus"
        Me.DataGridViewAddinStatus.ReadOnly = True
        Me.DataGridViewAddinStatus.Size = New System.Drawing.Size(533, 289)
        Me.DataGridViewAddinStatus.TabIndex = 0
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Enabled = True
        Me.UpdateTimer.Interval = 500
        '
        'frmQueue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 314)
        Me.Controls.Add(Me.DockingTabQueue)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmQueue"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Engine Queue"
        CType(Me.DockingTabQueue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DockingTabQueue.ResumeLayout(False)
        Me.TabPageQueue.ResumeLayout(False)
        CType(Me.DataGridViewQueue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageQueueHistory.ResumeLayout(False)
        CType(Me.DataGridViewQueueHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageAddinStatus.ResumeLayout(False)
        CType(Me.DataGridViewAddinStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DockingTabQueue As C1.Win.C1Command.C1DockingTab
    Friend WithEvents TabPageQueue As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents TabPageQueueHistory As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents TabPageAddinStatus As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents DataGridViewQueue As DataGridView
    Friend WithEvents DataGridViewQueueHistory As DataGridView
    Friend WithEvents DataGridViewAddinStatus As DataGridView
    Friend WithEvents UpdateTimer As Timer
End Class
