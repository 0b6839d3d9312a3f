Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStaleEmailRule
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditStaleEmailRule))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New C1.Win.C1Input.C1Button
        Me.cmdOK = New C1.Win.C1Input.C1Button
        Me.cmdChooseButton = New C1.Win.C1Input.C1Button
        Me.txtFolderName = New System.Windows.Forms.TextBox
        Me.lblFolder = New C1.Win.C1SuperTooltip.C1SuperLabel
        Me.cboExecutionAgeUnits = New System.Windows.Forms.ComboBox
        Me.txtExecutionAge = New System.Windows.Forms.TextBox
        Me.lblDeleteTheEmailAfter = New C1.Win.C1SuperTooltip.C1SuperLabel
        Me.lblFrom = New C1.Win.C1SuperTooltip.C1SuperLabel
        Me.cmdSelectFrom = New C1.Win.C1Input.C1Button
        Me.txtFromEmail = New System.Windows.Forms.TextBox
        Me.txtRuleName = New System.Windows.Forms.TextBox
        Me.lblRuleName = New C1.Win.C1SuperTooltip.C1SuperLabel
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Controls.Add(Me.cmdChooseButton)
        Me.GroupBox1.Controls.Add(Me.txtFolderName)
        Me.GroupBox1.Controls.Add(Me.lblFolder)
        Me.GroupBox1.Controls.Add(Me.cboExecutionAgeUnits)
        Me.GroupBox1.Controls.Add(Me.txtExecutionAge)
        Me.GroupBox1.Controls.Add(Me.lblDeleteTheEmailAfter)
        Me.GroupBox1.Controls.Add(Me.lblFrom)
        Me.GroupBox1.Controls.Add(Me.cmdSelectFrom)
        Me.GroupBox1.Controls.Add(Me.txtFromEmail)
        Me.GroupBox1.Controls.Add(Me.txtRuleName)
        Me.GroupBox1.Controls.Add(Me.lblRuleName)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 336)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(262, 293)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 22)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(174, 293)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 22)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.cmdOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'cmdChooseButton
        '
        Me.cmdChooseButton.Location = New System.Drawing.Point(192, 225)
        Me.cmdChooseButton.Name = "cmdChooseButton"
        Me.cmdChooseButton.Size = New System.Drawing.Size(146, 22)
        Me.cmdChooseButton.TabIndex = 6
        Me.cmdChooseButton.Text = "Choose &Folder..."
        Me.cmdChooseButton.UseVisualStyleBackColor = True
        Me.cmdChooseButton.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.cmdChooseButton.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'txtFolderName
        '
        Me.txtFolderName.Location = New System.Drawing.Point(10, 197)
        Me.txtFolderName.Name = "txtFolderName"
        Me.txtFolderName.Size = New System.Drawing.Size(328, 20)
        Me.txtFolderName.TabIndex = 5
        '
        'lblFolder
        '
        Me.lblFolder.Location = New System.Drawing.Point(10, 176)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(126, 18)
        Me.lblFolder.TabIndex = 34
        Me.lblFolder.Text = "Look in folder:"
        Me.lblFolder.UseMnemonic = True
        '
        'cboExecutionAgeUnits
        '
        Me.cboExecutionAgeUnits.FormattingEnabled = True
        Me.cboExecutionAgeUnits.Items.AddRange(New Object() {"Minutes", "Hours", "Days", "Months"})
        Me.cboExecutionAgeUnits.Location = New System.Drawing.Point(39, 146)
        Me.cboExecutionAgeUnits.Name = "cboExecutionAgeUnits"
        Me.cboExecutionAgeUnits.Size = New System.Drawing.Size(89, 21)
        Me.cboExecutionAgeUnits.TabIndex = 4
        Me.cboExecutionAgeUnits.Text = "Hours"
        '
        'txtExecutionAge
        '
        Me.txtExecutionAge.Location = New System.Drawing.Point(10, 146)
        Me.txtExecutionAge.Name = "txtExecutionAge"
        Me.txtExecutionAge.Size = New System.Drawing.Size(26, 20)
        Me.txtExecutionAge.TabIndex = 3
        Me.txtExecutionAge.Text = "0"
        '
        'lblDeleteTheEmailAfter
        '
        Me.lblDeleteTheEmailAfter.Location = New System.Drawing.Point(10, 126)
        Me.lblDeleteTheEmailAfter.Name = "lblDeleteTheEmailAfter"
        Me.lblDeleteTheEmailAfter.Size = New System.Drawing.Size(113, 18)
        Me.lblDeleteTheEmailAfter.TabIndex = 31
        Me.lblDeleteTheEmailAfter.Text = "Delete the email after:"
        Me.lblDeleteTheEmailAfter.UseMnemonic = True
        '
        'lblFrom
        '
        Me.lblFrom.Location = New System.Drawing.Point(10, 76)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(172, 18)
        Me.lblFrom.TabIndex = 30
        Me.lblFrom.Text = "From Email Address Or Name:"
        Me.lblFrom.UseMnemonic = True
        '
        'cmdSelectFrom
        '
        Me.cmdSelectFrom.Location = New System.Drawing.Point(262, 97)
        Me.cmdSelectFrom.Name = "cmdSelectFrom"
        Me.cmdSelectFrom.Size = New System.Drawing.Size(76, 22)
        Me.cmdSelectFrom.TabIndex = 2
        Me.cmdSelectFrom.Text = "&Select..."
        Me.cmdSelectFrom.UseVisualStyleBackColor = True
        Me.cmdSelectFrom.VisualStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.cmdSelectFrom.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'txtFromEmail
        '
        Me.txtFromEmail.AcceptsReturn = True
        Me.txtFromEmail.BackColor = System.Drawing.SystemColors.Window
        Me.txtFromEmail.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFromEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFromEmail.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFromEmail.Location = New System.Drawing.Point(10, 97)
        Me.txtFromEmail.MaxLength = 0
        Me.txtFromEmail.Name = "txtFromEmail"
        Me.txtFromEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFromEmail.Size = New System.Drawing.Size(241, 20)
        Me.txtFromEmail.TabIndex = 1
        '
        'txtRuleName
        '
        Me.txtRuleName.Location = New System.Drawing.Point(10, 47)
        Me.txtRuleName.Name = "txtRuleName"
        Me.txtRuleName.Size = New System.Drawing.Size(241, 20)
        Me.txtRuleName.TabIndex = 0
        '
        'lblRuleName
        '
        Me.lblRuleName.Location = New System.Drawing.Point(10, 26)
        Me.lblRuleName.Name = "lblRuleName"
        Me.lblRuleName.Size = New System.Drawing.Size(80, 19)
        Me.lblRuleName.TabIndex = 2
        Me.lblRuleName.Text = "Rule Name:"
        Me.lblRuleName.UseMnemonic = True
        '
        'frmEditStaleEmailRule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(380, 353)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEditStaleEmailRule"
        Me.Text = "Add/Edit Stale Email Rule"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
    Friend WithEvents cmdChooseButton As C1.Win.C1Input.C1Button
    Friend WithEvents txtFolderName As System.Windows.Forms.TextBox
    Friend WithEvents lblFolder As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents cboExecutionAgeUnits As System.Windows.Forms.ComboBox
    Friend WithEvents txtExecutionAge As System.Windows.Forms.TextBox
    Friend WithEvents lblDeleteTheEmailAfter As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblFrom As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents cmdSelectFrom As C1.Win.C1Input.C1Button
    Friend WithEvents txtFromEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtRuleName As System.Windows.Forms.TextBox
    Friend WithEvents lblRuleName As C1.Win.C1SuperTooltip.C1SuperLabel
End Class
