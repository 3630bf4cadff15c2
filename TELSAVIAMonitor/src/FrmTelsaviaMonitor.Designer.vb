<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTelsaviaMonitor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTelsaviaMonitor))
        Me.LstMonitor = New System.Windows.Forms.ListBox()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnStart = New System.Windows.Forms.Button()
        Me.BtnClear = New System.Windows.Forms.Button()
        Me.BtnNotepad = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LstMonitor
        '
        Me.LstMonitor.FormattingEnabled = True
        Me.LstMonitor.Location = New System.Drawing.Point(12, 12)
        Me.LstMonitor.Name = "LstMonitor"
        Me.LstMonitor.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.LstMonitor.Size = New System.Drawing.Size(341, 394)
        Me.LstMonitor.TabIndex = 1
        Me.LstMonitor.TabStop = False
        '
        'BtnExit
        '
        Me.BtnExit.Image = My.Resources.ExitForm_24
        Me.BtnExit.Location = New System.Drawing.Point(295, 412)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(58, 62)
        Me.BtnExit.TabIndex = 0
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'BtnStart
        '
        Me.BtnStart.Image = My.Resources.GreenCheckmark_24
        Me.BtnStart.Location = New System.Drawing.Point(140, 412)
        Me.BtnStart.Name = "BtnStart"
        Me.BtnStart.Size = New System.Drawing.Size(58, 62)
        Me.BtnStart.TabIndex = 4
        Me.BtnStart.Text = "Start"
        Me.BtnStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnStart.UseVisualStyleBackColor = True
        '
        'BtnClear
        '
        Me.BtnClear.Image = My.Resources.EraserPink2_24
        Me.BtnClear.Location = New System.Drawing.Point(76, 412)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.Size = New System.Drawing.Size(58, 62)
        Me.BtnClear.TabIndex = 3
        Me.BtnClear.Text = "Clear"
        Me.BtnClear.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnClear.UseVisualStyleBackColor = True
        '
        'BtnNotepad
        '
        Me.BtnNotepad.Image = My.Resources.notepad
        Me.BtnNotepad.Location = New System.Drawing.Point(12, 412)
        Me.BtnNotepad.Name = "BtnNotepad"
        Me.BtnNotepad.Size = New System.Drawing.Size(58, 62)
        Me.BtnNotepad.TabIndex = 2
        Me.BtnNotepad.Text = "Notepad"
        Me.BtnNotepad.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnNotepad.UseVisualStyleBackColor = True
        '
        'FrmTelsaviaMonitor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 486)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnStart)
        Me.Controls.Add(Me.BtnClear)
        Me.Controls.Add(Me.LstMonitor)
        Me.Controls.Add(Me.BtnNotepad)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmTelsaviaMonitor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TELSAVIA Monitor"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstMonitor As System.Windows.Forms.ListBox
    Friend WithEvents BtnStart As System.Windows.Forms.Button
    Friend WithEvents BtnClear As Button
    Friend WithEvents BtnNotepad As Button
    Friend WithEvents BtnExit As Button
End Class
