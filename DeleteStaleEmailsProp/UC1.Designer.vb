<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC1
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.C1DockingTab1 = New C1.Win.C1Command.C1DockingTab()
        Me.vsIndexTab1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.grdStaleEmailRules = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmdEmailDelete = New C1.Win.C1Input.C1Button()
        Me.cmdEmailEdit = New C1.Win.C1Input.C1Button()
        Me.cmdEmailAdd = New C1.Win.C1Input.C1Button()
        Me.C1DockingTabPage2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.grpReports = New System.Windows.Forms.GroupBox()
        Me.cmdViewReport = New C1.Win.C1Input.C1Button()
        Me.chkReportWanted = New System.Windows.Forms.CheckBox()
        Me.grpRunNow = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblRuleName = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.cmdRunNow = New C1.Win.C1Input.C1Button()
        Me.lblInstructionsBackup = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.grpTimerControl = New System.Windows.Forms.GroupBox()
        Me.chkTimerEnabled = New System.Windows.Forms.CheckBox()
        Me.lblTimerGranularityUnits = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.txtTimerGranularity = New System.Windows.Forms.TextBox()
        Me.lblTimerGranularity = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        CType(Me.C1DockingTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTab1.SuspendLayout()
        Me.vsIndexTab1.SuspendLayout()
        CType(Me.grdStaleEmailRules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTabPage2.SuspendLayout()
        Me.grpReports.SuspendLayout()
        Me.grpRunNow.SuspendLayout()
        Me.grpTimerControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1DockingTab1
        '
        Me.C1DockingTab1.Controls.Add(Me.vsIndexTab1)
        Me.C1DockingTab1.Controls.Add(Me.C1DockingTabPage2)
        Me.C1DockingTab1.Location = New System.Drawing.Point(8, 8)
        Me.C1DockingTab1.Name = "C1DockingTab1"
        Me.C1DockingTab1.SelectedIndex = 1
        Me.C1DockingTab1.Size = New System.Drawing.Size(466, 362)
        Me.C1DockingTab1.TabIndex = 0
        Me.C1DockingTab1.TabsSpacing = 5
        Me.C1DockingTab1.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2010
        Me.C1DockingTab1.VisualStyle = C1.Win.C1Command.VisualStyle.Office2007Blue
        Me.C1DockingTab1.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2007Blue
        '
        'vsIndexTab1
        '
        Me.vsIndexTab1.Controls.Add(Me.grdStaleEmailRules)
        Me.vsIndexTab1.Controls.Add(Me.cmdEmailDelete)
        Me.vsIndexTab1.Controls.Add(Me.cmdEmailEdit)
        Me.vsIndexTab1.Controls.Add(Me.cmdEmailAdd)
        Me.vsIndexTab1.Location = New System.Drawing.Point(1, 24)
        Me.vsIndexTab1.Name = "vsIndexTab1"
        Me.vsIndexTab1.Size = New System.Drawing.Size(464, 337)
        Me.vsIndexTab1.TabIndex = 0
        Me.vsIndexTab1.Text = "&Configure Stale Emails"
        '
        'grdStaleEmailRules
        '
        Me.grdStaleEmailRules.AllowEditing = False
        Me.grdStaleEmailRules.ColumnInfo = "3,0,0,0,0,85,Columns:"
        Me.grdStaleEmailRules.ExtendLastCol = True
        Me.grdStaleEmailRules.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.grdStaleEmailRules.Location = New System.Drawing.Point(12, 18)
        Me.grdStaleEmailRules.Name = "grdStaleEmailRules"
        Me.grdStaleEmailRules.Rows.DefaultSize = 17
        Me.grdStaleEmailRules.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grdStaleEmailRules.Size = New System.Drawing.Size(440, 256)
        Me.grdStaleEmailRules.TabIndex = 4
        Me.grdStaleEmailRules.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'cmdEmailDelete
        '
        Me.cmdEmailDelete.Location = New System.Drawing.Point(363, 292)
        Me.cmdEmailDelete.Name = "cmdEmailDelete"
        Me.cmdEmailDelete.Size = New System.Drawing.Size(90, 22)
        Me.cmdEmailDelete.TabIndex = 3
        Me.cmdEmailDelete.Text = "&Delete"
        Me.cmdEmailDelete.UseVisualStyleBackColor = True
        '
        'cmdEmailEdit
        '
        Me.cmdEmailEdit.Location = New System.Drawing.Point(264, 292)
        Me.cmdEmailEdit.Name = "cmdEmailEdit"
        Me.cmdEmailEdit.Size = New System.Drawing.Size(90, 22)
        Me.cmdEmailEdit.TabIndex = 2
        Me.cmdEmailEdit.Text = "&Edit"
        Me.cmdEmailEdit.UseVisualStyleBackColor = True
        '
        'cmdEmailAdd
        '
        Me.cmdEmailAdd.Location = New System.Drawing.Point(166, 292)
        Me.cmdEmailAdd.Name = "cmdEmailAdd"
        Me.cmdEmailAdd.Size = New System.Drawing.Size(90, 22)
        Me.cmdEmailAdd.TabIndex = 1
        Me.cmdEmailAdd.Text = "&Add"
        Me.cmdEmailAdd.UseVisualStyleBackColor = True
        '
        'C1DockingTabPage2
        '
        Me.C1DockingTabPage2.Controls.Add(Me.grpReports)
        Me.C1DockingTabPage2.Controls.Add(Me.grpRunNow)
        Me.C1DockingTabPage2.Controls.Add(Me.grpTimerControl)
        Me.C1DockingTabPage2.Location = New System.Drawing.Point(1, 24)
        Me.C1DockingTabPage2.Name = "C1DockingTabPage2"
        Me.C1DockingTabPage2.Size = New System.Drawing.Size(464, 337)
        Me.C1DockingTabPage2.TabIndex = 1
        Me.C1DockingTabPage2.Text = "&Settings"
        '
        'grpReports
        '
        Me.grpReports.Controls.Add(Me.cmdViewReport)
        Me.grpReports.Controls.Add(Me.chkReportWanted)
        Me.grpReports.ForeColor = System.Drawing.Color.Black
        Me.grpReports.Location = New System.Drawing.Point(12, 90)
        Me.grpReports.Name = "grpReports"
        Me.grpReports.Size = New System.Drawing.Size(442, 56)
        Me.grpReports.TabIndex = 3
        Me.grpReports.TabStop = False
        '
        'cmdViewReport
        '
        Me.cmdViewReport.AutoSize = True
        Me.cmdViewReport.Location = New System.Drawing.Point(198, 18)
        Me.cmdViewReport.Name = "cmdViewReport"
        Me.cmdViewReport.Size = New System.Drawing.Size(120, 23)
        Me.cmdViewReport.TabIndex = 1
        Me.cmdViewReport.Text = "&View Reports Folder"
        Me.cmdViewReport.UseVisualStyleBackColor = True
        '
        'chkReportWanted
        '
        Me.chkReportWanted.AutoSize = True
        Me.chkReportWanted.ForeColor = System.Drawing.Color.Black
        Me.chkReportWanted.Location = New System.Drawing.Point(13, 22)
        Me.chkReportWanted.Name = "chkReportWanted"
        Me.chkReportWanted.Size = New System.Drawing.Size(109, 17)
        Me.chkReportWanted.TabIndex = 0
        Me.chkReportWanted.Text = "Generate a report"
        Me.chkReportWanted.UseVisualStyleBackColor = True
        '
        'grpRunNow
        '
        Me.grpRunNow.Controls.Add(Me.cmdCancel)
        Me.grpRunNow.Controls.Add(Me.ProgressBar1)
        Me.grpRunNow.Controls.Add(Me.lblRuleName)
        Me.grpRunNow.Controls.Add(Me.cmdRunNow)
        Me.grpRunNow.Controls.Add(Me.lblInstructionsBackup)
        Me.grpRunNow.ForeColor = System.Drawing.Color.Black
        Me.grpRunNow.Location = New System.Drawing.Point(12, 148)
        Me.grpRunNow.Name = "grpRunNow"
        Me.grpRunNow.Size = New System.Drawing.Size(442, 169)
        Me.grpRunNow.TabIndex = 2
        Me.grpRunNow.TabStop = False
        Me.grpRunNow.Text = "Catch Up"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(341, 127)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(91, 22)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(6, 106)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(428, 16)
        Me.ProgressBar1.TabIndex = 11
        '
        'lblRuleName
        '
        Me.lblRuleName.Location = New System.Drawing.Point(10, 82)
        Me.lblRuleName.Name = "lblRuleName"
        Me.lblRuleName.Size = New System.Drawing.Size(397, 20)
        Me.lblRuleName.TabIndex = 10
        Me.lblRuleName.Text = "Rule"
        Me.lblRuleName.UseMnemonic = True
        '
        'cmdRunNow
        '
        Me.cmdRunNow.Location = New System.Drawing.Point(17, 50)
        Me.cmdRunNow.Name = "cmdRunNow"
        Me.cmdRunNow.Size = New System.Drawing.Size(120, 22)
        Me.cmdRunNow.TabIndex = 9
        Me.cmdRunNow.Text = "&Run Now"
        Me.cmdRunNow.UseVisualStyleBackColor = True
        Me.cmdRunNow.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lblInstructionsBackup
        '
        Me.lblInstructionsBackup.ForeColor = System.Drawing.Color.Black
        Me.lblInstructionsBackup.Location = New System.Drawing.Point(10, 18)
        Me.lblInstructionsBackup.Name = "lblInstructionsBackup"
        Me.lblInstructionsBackup.Size = New System.Drawing.Size(426, 24)
        Me.lblInstructionsBackup.TabIndex = 0
        Me.lblInstructionsBackup.Text = "You can run all your rules immediately by clicking on the ""Run Now"" button:"
        Me.lblInstructionsBackup.UseMnemonic = True
        '
        'grpTimerControl
        '
        Me.grpTimerControl.Controls.Add(Me.chkTimerEnabled)
        Me.grpTimerControl.Controls.Add(Me.lblTimerGranularityUnits)
        Me.grpTimerControl.Controls.Add(Me.txtTimerGranularity)
        Me.grpTimerControl.Controls.Add(Me.lblTimerGranularity)
        Me.grpTimerControl.ForeColor = System.Drawing.Color.Black
        Me.grpTimerControl.Location = New System.Drawing.Point(12, 14)
        Me.grpTimerControl.Name = "grpTimerControl"
        Me.grpTimerControl.Size = New System.Drawing.Size(442, 74)
        Me.grpTimerControl.TabIndex = 0
        Me.grpTimerControl.TabStop = False
        Me.grpTimerControl.Text = "Timer Control"
        '
        'chkTimerEnabled
        '
        Me.chkTimerEnabled.AutoSize = True
        Me.chkTimerEnabled.Location = New System.Drawing.Point(13, 21)
        Me.chkTimerEnabled.Name = "chkTimerEnabled"
        Me.chkTimerEnabled.Size = New System.Drawing.Size(100, 17)
        Me.chkTimerEnabled.TabIndex = 3
        Me.chkTimerEnabled.Text = "Timer is running"
        Me.chkTimerEnabled.UseVisualStyleBackColor = True
        '
        'lblTimerGranularityUnits
        '
        Me.lblTimerGranularityUnits.Location = New System.Drawing.Point(146, 45)
        Me.lblTimerGranularityUnits.Name = "lblTimerGranularityUnits"
        Me.lblTimerGranularityUnits.Size = New System.Drawing.Size(107, 19)
        Me.lblTimerGranularityUnits.TabIndex = 2
        Me.lblTimerGranularityUnits.Text = "minutes"
        Me.lblTimerGranularityUnits.UseMnemonic = True
        '
        'txtTimerGranularity
        '
        Me.txtTimerGranularity.Location = New System.Drawing.Point(119, 45)
        Me.txtTimerGranularity.Name = "txtTimerGranularity"
        Me.txtTimerGranularity.Size = New System.Drawing.Size(24, 20)
        Me.txtTimerGranularity.TabIndex = 1
        Me.txtTimerGranularity.Text = "30"
        '
        'lblTimerGranularity
        '
        Me.lblTimerGranularity.Location = New System.Drawing.Point(12, 44)
        Me.lblTimerGranularity.Name = "lblTimerGranularity"
        Me.lblTimerGranularity.Size = New System.Drawing.Size(107, 19)
        Me.lblTimerGranularity.TabIndex = 0
        Me.lblTimerGranularity.Text = "Check emails every"
        Me.lblTimerGranularity.UseMnemonic = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'UC1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Controls.Add(Me.C1DockingTab1)
        Me.Name = "UC1"
        Me.Size = New System.Drawing.Size(480, 375)
        CType(Me.C1DockingTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTab1.ResumeLayout(False)
        Me.vsIndexTab1.ResumeLayout(False)
        CType(Me.grdStaleEmailRules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTabPage2.ResumeLayout(False)
        Me.grpReports.ResumeLayout(False)
        Me.grpReports.PerformLayout()
        Me.grpRunNow.ResumeLayout(False)
        Me.grpTimerControl.ResumeLayout(False)
        Me.grpTimerControl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents C1DockingTab1 As C1.Win.C1Command.C1DockingTab
    Friend WithEvents vsIndexTab1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents C1DockingTabPage2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cmdEmailAdd As C1.Win.C1Input.C1Button
    Friend WithEvents cmdEmailDelete As C1.Win.C1Input.C1Button
    Friend WithEvents cmdEmailEdit As C1.Win.C1Input.C1Button
    Friend WithEvents grpTimerControl As System.Windows.Forms.GroupBox
    Friend WithEvents grdStaleEmailRules As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents grpRunNow As System.Windows.Forms.GroupBox
    Friend WithEvents lblInstructionsBackup As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblTimerGranularityUnits As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents txtTimerGranularity As System.Windows.Forms.TextBox
    Friend WithEvents lblTimerGranularity As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents cmdRunNow As C1.Win.C1Input.C1Button
    Friend WithEvents grpReports As System.Windows.Forms.GroupBox
    Friend WithEvents cmdViewReport As C1.Win.C1Input.C1Button
    Friend WithEvents chkReportWanted As System.Windows.Forms.CheckBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblRuleName As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents chkTimerEnabled As System.Windows.Forms.CheckBox

End Class
