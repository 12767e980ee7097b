<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileLoadEquates = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditInsertLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditFindReplace = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgvCode = New System.Windows.Forms.DataGridView()
        Me.colAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colHex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colError = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.stsMain = New System.Windows.Forms.StatusStrip()
        Me.lblHelp = New System.Windows.Forms.ToolStripStatusLabel()
        Me.mnuMain.SuspendLayout()
        CType(Me.dgvCode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(984, 24)
        Me.mnuMain.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNew, Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileLoadEquates})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.Name = "mnuFileNew"
        Me.mnuFileNew.Text = "&New"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.Text = "&Open..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.Text = "&Save"
        '
        'mnuFileLoadEquates
        '
        Me.mnuFileLoadEquates.Name = "mnuFileLoadEquates"
        Me.mnuFileLoadEquates.Text = "Load &Equates..."
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditUndo, Me.mnuEditInsertLine, Me.mnuEditFindReplace})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditUndo
        '
        Me.mnuEditUndo.Name = "mnuEditUndo"
        Me.mnuEditUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuEditUndo.Text = "&Undo"
        '
        'mnuEditInsertLine
        '
        Me.mnuEditInsertLine.Name = "mnuEditInsertLine"
        Me.mnuEditInsertLine.Text = "&Insert Line"
        '
        'mnuEditFindReplace
        '
        Me.mnuEditFindReplace.Name = "mnuEditFindReplace"
        Me.mnuEditFindReplace.Text = "&Find/Replace..."
        '
        'dgvCode
        '
        Me.dgvCode.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAddress, Me.colCode, Me.colHex, Me.colError})
        Me.dgvCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCode.Location = New System.Drawing.Point(0, 24)
        Me.dgvCode.Name = "dgvCode"
        Me.dgvCode.Size = New System.Drawing.Size(984, 515)
        Me.dgvCode.TabIndex = 1
        '
        'colAddress
        '
        Me.colAddress.HeaderText = "Address"
        Me.colAddress.Name = "colAddress"
        Me.colAddress.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colAddress.ReadOnly = True
        Me.colAddress.Width = 60
        '
        'colCode
        '
        Me.colCode.DefaultCellStyle.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.colCode.HeaderText = "Code"
        Me.colCode.Name = "colCode"
        Me.colCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colCode.Width = 480
        '
        'colHex
        '
        Me.colHex.DefaultCellStyle.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.colHex.HeaderText = "Hex"
        Me.colHex.Name = "colHex"
        Me.colHex.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colHex.ReadOnly = True
        Me.colHex.Width = 140
        '
        'colError
        '
        Me.colError.HeaderText = "Error"
        Me.colError.Name = "colError"
        Me.colError.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colError.ReadOnly = True
        Me.colError.Width = 240
        '
        'stsMain
        '
        Me.stsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblHelp})
        Me.stsMain.Location = New System.Drawing.Point(0, 539)
        Me.stsMain.Name = "stsMain"
        Me.stsMain.Size = New System.Drawing.Size(984, 22)
        Me.stsMain.TabIndex = 2
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(0, 17)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me.dgvCode)
        Me.Controls.Add(Me.stsMain)
        Me.Controls.Add(Me.mnuMain)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "Atari Assembler"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        CType(Me.dgvCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stsMain.ResumeLayout(False)
        Me.stsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileLoadEquates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditInsertLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditFindReplace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvCode As System.Windows.Forms.DataGridView
    Friend WithEvents colAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colHex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colError As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents stsMain As System.Windows.Forms.StatusStrip
    Friend WithEvents lblHelp As System.Windows.Forms.ToolStripStatusLabel
End Class
