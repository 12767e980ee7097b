<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFindReplace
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
        Me.tbsFindReplace = New System.Windows.Forms.TabControl()
        Me.tabFind = New System.Windows.Forms.TabPage()
        Me.tabReplace = New System.Windows.Forms.TabPage()
        Me.lblFind = New System.Windows.Forms.Label()
        Me.lblReplace = New System.Windows.Forms.Label()
        Me.cboFind = New System.Windows.Forms.ComboBox()
        Me.cboReplace = New System.Windows.Forms.ComboBox()
        Me.btnFindNext = New System.Windows.Forms.Button()
        Me.btnReplace = New System.Windows.Forms.Button()
        Me.btnReplaceAll = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.chkMatchCase = New System.Windows.Forms.CheckBox()
        Me.tbsFindReplace.SuspendLayout()
        Me.tabReplace.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbsFindReplace
        '
        Me.tbsFindReplace.Controls.Add(Me.tabFind)
        Me.tbsFindReplace.Controls.Add(Me.tabReplace)
        Me.tbsFindReplace.Location = New System.Drawing.Point(12, 12)
        Me.tbsFindReplace.Name = "tbsFindReplace"
        Me.tbsFindReplace.SelectedIndex = 0
        Me.tbsFindReplace.Size = New System.Drawing.Size(663, 136)
        Me.tbsFindReplace.TabIndex = 0
        '
        'tabFind
        '
        Me.tabFind.BackColor = System.Drawing.SystemColors.Window
        Me.tabFind.Location = New System.Drawing.Point(4, 22)
        Me.tabFind.Name = "tabFind"
        Me.tabFind.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFind.Size = New System.Drawing.Size(655, 110)
        Me.tabFind.TabIndex = 0
        Me.tabFind.Text = "Find"
        '
        'tabReplace
        '
        Me.tabReplace.BackColor = System.Drawing.SystemColors.Window
        Me.tabReplace.Controls.Add(Me.lblFind)
        Me.tabReplace.Controls.Add(Me.lblReplace)
        Me.tabReplace.Controls.Add(Me.cboFind)
        Me.tabReplace.Controls.Add(Me.cboReplace)
        Me.tabReplace.Location = New System.Drawing.Point(4, 22)
        Me.tabReplace.Name = "tabReplace"
        Me.tabReplace.Padding = New System.Windows.Forms.Padding(3)
        Me.tabReplace.Size = New System.Drawing.Size(655, 110)
        Me.tabReplace.TabIndex = 1
        Me.tabReplace.Text = "Replace"
        '
        'lblFind
        '
        Me.lblFind.AutoSize = True
        Me.lblFind.Location = New System.Drawing.Point(46, 24)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(33, 13)
        Me.lblFind.TabIndex = 7
        Me.lblFind.Text = "Find: "
        Me.lblFind.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblReplace
        '
        Me.lblReplace.AutoSize = True
        Me.lblReplace.Location = New System.Drawing.Point(6, 63)
        Me.lblReplace.Name = "lblReplace"
        Me.lblReplace.Size = New System.Drawing.Size(78, 13)
        Me.lblReplace.TabIndex = 5
        Me.lblReplace.Text = "Replace with:  "
        Me.lblReplace.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboFind
        '
        Me.cboFind.FormattingEnabled = True
        Me.cboFind.Location = New System.Drawing.Point(85, 21)
        Me.cboFind.Name = "cboFind"
        Me.cboFind.Size = New System.Drawing.Size(555, 21)
        Me.cboFind.TabIndex = 8
        '
        'cboReplace
        '
        Me.cboReplace.FormattingEnabled = True
        Me.cboReplace.Location = New System.Drawing.Point(85, 60)
        Me.cboReplace.Name = "cboReplace"
        Me.cboReplace.Size = New System.Drawing.Size(555, 21)
        Me.cboReplace.TabIndex = 6
        '
        'btnFindNext
        '
        Me.btnFindNext.Location = New System.Drawing.Point(600, 166)
        Me.btnFindNext.Name = "btnFindNext"
        Me.btnFindNext.Size = New System.Drawing.Size(75, 28)
        Me.btnFindNext.TabIndex = 1
        Me.btnFindNext.Text = "Find Next"
        Me.btnFindNext.UseVisualStyleBackColor = True
        '
        'btnReplace
        '
        Me.btnReplace.Location = New System.Drawing.Point(496, 166)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Size = New System.Drawing.Size(75, 28)
        Me.btnReplace.TabIndex = 2
        Me.btnReplace.Text = "Replace"
        Me.btnReplace.UseVisualStyleBackColor = True
        Me.btnReplace.Visible = False
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.Location = New System.Drawing.Point(415, 166)
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.Size = New System.Drawing.Size(75, 28)
        Me.btnReplaceAll.TabIndex = 3
        Me.btnReplaceAll.Text = "Replace All"
        Me.btnReplaceAll.UseVisualStyleBackColor = True
        Me.btnReplaceAll.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(13, 174)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 4
        '
        'chkMatchCase
        '
        Me.chkMatchCase.AutoSize = True
        Me.chkMatchCase.Location = New System.Drawing.Point(12, 170)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.Size = New System.Drawing.Size(83, 17)
        Me.chkMatchCase.TabIndex = 5
        Me.chkMatchCase.Text = "Match Case"
        Me.chkMatchCase.UseVisualStyleBackColor = True
        '
        'frmFindReplace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(686, 208)
        Me.Controls.Add(Me.chkMatchCase)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnReplaceAll)
        Me.Controls.Add(Me.btnReplace)
        Me.Controls.Add(Me.btnFindNext)
        Me.Controls.Add(Me.tbsFindReplace)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFindReplace"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Find and Replace"
        Me.tbsFindReplace.ResumeLayout(False)
        Me.tabReplace.ResumeLayout(False)
        Me.tabReplace.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbsFindReplace As System.Windows.Forms.TabControl
    Friend WithEvents tabFind As System.Windows.Forms.TabPage
    Friend WithEvents tabReplace As System.Windows.Forms.TabPage
    Friend WithEvents btnFindNext As System.Windows.Forms.Button
    Friend WithEvents cboReplace As System.Windows.Forms.ComboBox
    Friend WithEvents btnReplace As System.Windows.Forms.Button
    Friend WithEvents btnReplaceAll As System.Windows.Forms.Button
    Friend WithEvents lblReplace As System.Windows.Forms.Label
    Friend WithEvents lblFind As System.Windows.Forms.Label
    Friend WithEvents cboFind As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
End Class
