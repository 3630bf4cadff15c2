<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTransmit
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
        Me.LstStatus = New System.Windows.Forms.ListBox()
        Me.PbTransmit = New System.Windows.Forms.ProgressBar()
        Me.BtnNotepad = New System.Windows.Forms.Button()
        Me.BtnInquire = New System.Windows.Forms.Button()
        Me.BtnTransmit = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnSetName = New System.Windows.Forms.Button()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LstStatus
        '
        Me.LstStatus.FormattingEnabled = True
        Me.LstStatus.HorizontalScrollbar = True
        Me.LstStatus.Location = New System.Drawing.Point(12, 67)
        Me.LstStatus.Name = "LstStatus"
        Me.LstStatus.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.LstStatus.Size = New System.Drawing.Size(334, 368)
        Me.LstStatus.TabIndex = 1
        Me.LstStatus.TabStop = False
        '
        'PbTransmit
        '
        Me.PbTransmit.Location = New System.Drawing.Point(12, 437)
        Me.PbTransmit.Name = "PbTransmit"
        Me.PbTransmit.Size = New System.Drawing.Size(334, 9)
        Me.PbTransmit.TabIndex = 8
        '
        'BtnNotepad
        '
        Me.BtnNotepad.Image = My.Resources.Resources.notepad
        Me.BtnNotepad.Location = New System.Drawing.Point(352, 67)
        Me.BtnNotepad.Name = "BtnNotepad"
        Me.BtnNotepad.Size = New System.Drawing.Size(58, 62)
        Me.BtnNotepad.TabIndex = 2
        Me.BtnNotepad.Text = "Notepad"
        Me.BtnNotepad.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnNotepad.UseVisualStyleBackColor = True
        Me.BtnNotepad.Visible = False
        '
        'BtnInquire
        '
        Me.BtnInquire.Image = My.Resources.Resources.Question_24
        Me.BtnInquire.Location = New System.Drawing.Point(352, 169)
        Me.BtnInquire.Name = "BtnInquire"
        Me.BtnInquire.Size = New System.Drawing.Size(58, 62)
        Me.BtnInquire.TabIndex = 3
        Me.BtnInquire.Text = "Inquire"
        Me.BtnInquire.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnInquire.UseVisualStyleBackColor = True
        '
        'BtnTransmit
        '
        Me.BtnTransmit.Image = My.Resources.Resources.Stop_Light_Yellow_Green_24_n_p
        Me.BtnTransmit.Location = New System.Drawing.Point(352, 305)
        Me.BtnTransmit.Name = "BtnTransmit"
        Me.BtnTransmit.Size = New System.Drawing.Size(58, 62)
        Me.BtnTransmit.TabIndex = 4
        Me.BtnTransmit.Text = "Transmit"
        Me.BtnTransmit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnTransmit.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Image = My.Resources.Resources.ExitForm_24
        Me.BtnExit.Location = New System.Drawing.Point(352, 373)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(58, 62)
        Me.BtnExit.TabIndex = 0
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'BtnSetName
        '
        Me.BtnSetName.Image = My.Resources.Resources.Edit_24
        Me.BtnSetName.Location = New System.Drawing.Point(352, 237)
        Me.BtnSetName.MaximumSize = New System.Drawing.Size(58, 62)
        Me.BtnSetName.Name = "BtnSetName"
        Me.BtnSetName.Size = New System.Drawing.Size(58, 62)
        Me.BtnSetName.TabIndex = 9
        Me.BtnSetName.Text = "Set Name"
        Me.BtnSetName.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSetName.UseVisualStyleBackColor = True
        '
        'lblInstructions
        '
        Me.lblInstructions.BackColor = System.Drawing.SystemColors.Info
        Me.lblInstructions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInstructions.Location = New System.Drawing.Point(12, 9)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Padding = New System.Windows.Forms.Padding(3)
        Me.lblInstructions.Size = New System.Drawing.Size(398, 51)
        Me.lblInstructions.TabIndex = 10
        Me.lblInstructions.Text = "lblInstructions"
        '
        'FrmTransmit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 455)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.BtnSetName)
        Me.Controls.Add(Me.BtnNotepad)
        Me.Controls.Add(Me.BtnInquire)
        Me.Controls.Add(Me.BtnTransmit)
        Me.Controls.Add(Me.PbTransmit)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.LstStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTransmit"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Keyless Entry Transmit"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstStatus As System.Windows.Forms.ListBox
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents PbTransmit As System.Windows.Forms.ProgressBar
    Friend WithEvents BtnTransmit As System.Windows.Forms.Button
    Friend WithEvents BtnInquire As System.Windows.Forms.Button
    Friend WithEvents BtnNotepad As System.Windows.Forms.Button
    Friend WithEvents BtnSetName As System.Windows.Forms.Button
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
End Class
