<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTELSAVIA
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTELSAVIA))
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.RdgELVHA = New System.Windows.Forms.RadioButton()
        Me.RdgELVAO = New System.Windows.Forms.RadioButton()
        Me.RdgELDNI = New System.Windows.Forms.RadioButton()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CkBxEmployed = New System.Windows.Forms.CheckBox()
        Me.RdgEDVHA = New System.Windows.Forms.RadioButton()
        Me.RdgEDVAO = New System.Windows.Forms.RadioButton()
        Me.RdgEDDNI = New System.Windows.Forms.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CkBxEnrolled = New System.Windows.Forms.CheckBox()
        Me.RdgFDVHA = New System.Windows.Forms.RadioButton()
        Me.RdgFDVAO = New System.Windows.Forms.RadioButton()
        Me.RdgFDDNI = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BtnEditAdditional = New System.Windows.Forms.Button()
        Me.ChkAdditionalCodes = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.BtnEditRestricted = New System.Windows.Forms.Button()
        Me.ChkRestrictedCodes = New System.Windows.Forms.CheckBox()
        Me.LblCaption = New System.Windows.Forms.Label()
        Me.ChkEnableTELSAVIA = New System.Windows.Forms.CheckBox()
        Me.BtnMonitor = New System.Windows.Forms.Button()
        Me.BtnTransmit = New System.Windows.Forms.Button()
        Me.BtnOptions = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.Lblversion = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.RdgELVHA)
        Me.GroupBox6.Controls.Add(Me.RdgELVAO)
        Me.GroupBox6.Controls.Add(Me.RdgELDNI)
        Me.GroupBox6.Location = New System.Drawing.Point(16, 251)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(324, 87)
        Me.GroupBox6.TabIndex = 2
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Expenses && Ledger"
        '
        'RdgELVHA
        '
        Me.RdgELVHA.AutoSize = True
        Me.RdgELVHA.Location = New System.Drawing.Point(30, 64)
        Me.RdgELVHA.Name = "RdgELVHA"
        Me.RdgELVHA.Size = New System.Drawing.Size(211, 17)
        Me.RdgELVHA.TabIndex = 2
        Me.RdgELVHA.Text = "People on Visible and Hidden accounts"
        Me.RdgELVHA.UseVisualStyleBackColor = True
        '
        'RdgELVAO
        '
        Me.RdgELVAO.AutoSize = True
        Me.RdgELVAO.Location = New System.Drawing.Point(30, 42)
        Me.RdgELVAO.Name = "RdgELVAO"
        Me.RdgELVAO.Size = New System.Drawing.Size(175, 17)
        Me.RdgELVAO.TabIndex = 1
        Me.RdgELVAO.Text = "People on Visible accounts only"
        Me.RdgELVAO.UseVisualStyleBackColor = True
        '
        'RdgELDNI
        '
        Me.RdgELDNI.AutoSize = True
        Me.RdgELDNI.Checked = True
        Me.RdgELDNI.Location = New System.Drawing.Point(30, 20)
        Me.RdgELDNI.Name = "RdgELDNI"
        Me.RdgELDNI.Size = New System.Drawing.Size(91, 17)
        Me.RdgELDNI.TabIndex = 0
        Me.RdgELDNI.TabStop = True
        Me.RdgELDNI.Text = "Do Not Import"
        Me.RdgELDNI.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CkBxEmployed)
        Me.GroupBox5.Controls.Add(Me.RdgEDVHA)
        Me.GroupBox5.Controls.Add(Me.RdgEDVAO)
        Me.GroupBox5.Controls.Add(Me.RdgEDDNI)
        Me.GroupBox5.Location = New System.Drawing.Point(16, 152)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(324, 87)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Employee Data"
        '
        'CkBxEmployed
        '
        Me.CkBxEmployed.AutoSize = True
        Me.CkBxEmployed.Location = New System.Drawing.Point(224, 19)
        Me.CkBxEmployed.Name = "CkBxEmployed"
        Me.CkBxEmployed.Size = New System.Drawing.Size(94, 17)
        Me.CkBxEmployed.TabIndex = 1
        Me.CkBxEmployed.Text = "Employed only"
        Me.CkBxEmployed.UseVisualStyleBackColor = True
        '
        'RdgEDVHA
        '
        Me.RdgEDVHA.AutoSize = True
        Me.RdgEDVHA.Location = New System.Drawing.Point(30, 64)
        Me.RdgEDVHA.Name = "RdgEDVHA"
        Me.RdgEDVHA.Size = New System.Drawing.Size(166, 17)
        Me.RdgEDVHA.TabIndex = 2
        Me.RdgEDVHA.Text = "Visible and Hidden employees"
        Me.RdgEDVHA.UseVisualStyleBackColor = True
        '
        'RdgEDVAO
        '
        Me.RdgEDVAO.AutoSize = True
        Me.RdgEDVAO.Location = New System.Drawing.Point(30, 42)
        Me.RdgEDVAO.Name = "RdgEDVAO"
        Me.RdgEDVAO.Size = New System.Drawing.Size(131, 17)
        Me.RdgEDVAO.TabIndex = 1
        Me.RdgEDVAO.Text = "Visible Employees only"
        Me.RdgEDVAO.UseVisualStyleBackColor = True
        '
        'RdgEDDNI
        '
        Me.RdgEDDNI.AutoSize = True
        Me.RdgEDDNI.Checked = True
        Me.RdgEDDNI.Location = New System.Drawing.Point(30, 20)
        Me.RdgEDDNI.Name = "RdgEDDNI"
        Me.RdgEDDNI.Size = New System.Drawing.Size(91, 17)
        Me.RdgEDDNI.TabIndex = 0
        Me.RdgEDDNI.TabStop = True
        Me.RdgEDDNI.Text = "Do Not Import"
        Me.RdgEDDNI.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CkBxEnrolled)
        Me.GroupBox4.Controls.Add(Me.RdgFDVHA)
        Me.GroupBox4.Controls.Add(Me.RdgFDVAO)
        Me.GroupBox4.Controls.Add(Me.RdgFDDNI)
        Me.GroupBox4.Location = New System.Drawing.Point(16, 53)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(324, 87)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Family Data"
        '
        'CkBxEnrolled
        '
        Me.CkBxEnrolled.AutoSize = True
        Me.CkBxEnrolled.Location = New System.Drawing.Point(224, 17)
        Me.CkBxEnrolled.Name = "CkBxEnrolled"
        Me.CkBxEnrolled.Size = New System.Drawing.Size(86, 17)
        Me.CkBxEnrolled.TabIndex = 0
        Me.CkBxEnrolled.Text = "Enrolled only"
        Me.CkBxEnrolled.UseVisualStyleBackColor = True
        '
        'RdgFDVHA
        '
        Me.RdgFDVHA.AutoSize = True
        Me.RdgFDVHA.Location = New System.Drawing.Point(30, 64)
        Me.RdgFDVHA.Name = "RdgFDVHA"
        Me.RdgFDVHA.Size = New System.Drawing.Size(211, 17)
        Me.RdgFDVHA.TabIndex = 2
        Me.RdgFDVHA.Text = "People on Visible and Hidden accounts"
        Me.RdgFDVHA.UseVisualStyleBackColor = True
        '
        'RdgFDVAO
        '
        Me.RdgFDVAO.AutoSize = True
        Me.RdgFDVAO.Location = New System.Drawing.Point(30, 42)
        Me.RdgFDVAO.Name = "RdgFDVAO"
        Me.RdgFDVAO.Size = New System.Drawing.Size(175, 17)
        Me.RdgFDVAO.TabIndex = 1
        Me.RdgFDVAO.Text = "People on Visible accounts only"
        Me.RdgFDVAO.UseVisualStyleBackColor = True
        '
        'RdgFDDNI
        '
        Me.RdgFDDNI.AutoSize = True
        Me.RdgFDDNI.Checked = True
        Me.RdgFDDNI.Location = New System.Drawing.Point(30, 20)
        Me.RdgFDDNI.Name = "RdgFDDNI"
        Me.RdgFDDNI.Size = New System.Drawing.Size(91, 17)
        Me.RdgFDDNI.TabIndex = 0
        Me.RdgFDDNI.TabStop = True
        Me.RdgFDDNI.Text = "Do Not Import"
        Me.RdgFDDNI.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BtnEditAdditional)
        Me.GroupBox2.Controls.Add(Me.ChkAdditionalCodes)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 350)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(324, 51)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Additional Codes"
        '
        'BtnEditAdditional
        '
        Me.BtnEditAdditional.Enabled = False
        Me.BtnEditAdditional.Image = My.Resources.Resources.Edit_Add_icon
        Me.BtnEditAdditional.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEditAdditional.Location = New System.Drawing.Point(185, 10)
        Me.BtnEditAdditional.Name = "BtnEditAdditional"
        Me.BtnEditAdditional.Size = New System.Drawing.Size(93, 34)
        Me.BtnEditAdditional.TabIndex = 1
        Me.BtnEditAdditional.Text = "Edit Codes"
        Me.BtnEditAdditional.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEditAdditional.UseVisualStyleBackColor = True
        '
        'ChkAdditionalCodes
        '
        Me.ChkAdditionalCodes.AutoSize = True
        Me.ChkAdditionalCodes.Location = New System.Drawing.Point(30, 19)
        Me.ChkAdditionalCodes.Name = "ChkAdditionalCodes"
        Me.ChkAdditionalCodes.Size = New System.Drawing.Size(143, 17)
        Me.ChkAdditionalCodes.TabIndex = 0
        Me.ChkAdditionalCodes.Text = "Include Additional Codes"
        Me.ChkAdditionalCodes.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.BtnEditRestricted)
        Me.GroupBox3.Controls.Add(Me.ChkRestrictedCodes)
        Me.GroupBox3.Location = New System.Drawing.Point(16, 413)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(324, 51)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Restricted Codes"
        '
        'BtnEditRestricted
        '
        Me.BtnEditRestricted.Enabled = False
        Me.BtnEditRestricted.Image = My.Resources.Resources.Edit_Forbid_icon
        Me.BtnEditRestricted.Location = New System.Drawing.Point(185, 10)
        Me.BtnEditRestricted.Name = "BtnEditRestricted"
        Me.BtnEditRestricted.Size = New System.Drawing.Size(93, 34)
        Me.BtnEditRestricted.TabIndex = 1
        Me.BtnEditRestricted.Text = "Edit Codes"
        Me.BtnEditRestricted.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnEditRestricted.UseVisualStyleBackColor = True
        '
        'ChkRestrictedCodes
        '
        Me.ChkRestrictedCodes.AutoSize = True
        Me.ChkRestrictedCodes.Location = New System.Drawing.Point(30, 19)
        Me.ChkRestrictedCodes.Name = "ChkRestrictedCodes"
        Me.ChkRestrictedCodes.Size = New System.Drawing.Size(145, 17)
        Me.ChkRestrictedCodes.TabIndex = 0
        Me.ChkRestrictedCodes.Text = "Include Restricted Codes"
        Me.ChkRestrictedCodes.UseVisualStyleBackColor = True
        '
        'LblCaption
        '
        Me.LblCaption.AutoEllipsis = True
        Me.LblCaption.BackColor = System.Drawing.SystemColors.Info
        Me.LblCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblCaption.Location = New System.Drawing.Point(16, 24)
        Me.LblCaption.Name = "LblCaption"
        Me.LblCaption.Size = New System.Drawing.Size(324, 26)
        Me.LblCaption.TabIndex = 4
        Me.LblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ChkEnableTELSAVIA
        '
        Me.ChkEnableTELSAVIA.AutoSize = True
        Me.ChkEnableTELSAVIA.Location = New System.Drawing.Point(12, 12)
        Me.ChkEnableTELSAVIA.Name = "ChkEnableTELSAVIA"
        Me.ChkEnableTELSAVIA.Size = New System.Drawing.Size(153, 17)
        Me.ChkEnableTELSAVIA.TabIndex = 1
        Me.ChkEnableTELSAVIA.Text = "Enable TELSAVIA for this School"
        Me.ChkEnableTELSAVIA.UseVisualStyleBackColor = True
        '
        'BtnMonitor
        '
        Me.BtnMonitor.Enabled = False
        Me.BtnMonitor.Image = My.Resources.Resources.View_24
        Me.BtnMonitor.Location = New System.Drawing.Point(374, 383)
        Me.BtnMonitor.Name = "BtnMonitor"
        Me.BtnMonitor.Size = New System.Drawing.Size(58, 62)
        Me.BtnMonitor.TabIndex = 2
        Me.BtnMonitor.Text = "Monitor Codes"
        Me.BtnMonitor.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnMonitor.UseVisualStyleBackColor = True
        '
        'BtnTransmit
        '
        Me.BtnTransmit.Enabled = False
        Me.BtnTransmit.Image = My.Resources.Resources.Replace_24
        Me.BtnTransmit.Location = New System.Drawing.Point(374, 315)
        Me.BtnTransmit.Name = "BtnTransmit"
        Me.BtnTransmit.Size = New System.Drawing.Size(58, 62)
        Me.BtnTransmit.TabIndex = 3
        Me.BtnTransmit.Text = "Transmit"
        Me.BtnTransmit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnTransmit.UseVisualStyleBackColor = True
        '
        'BtnOptions
        '
        Me.BtnOptions.Enabled = False
        Me.BtnOptions.Image = My.Resources.Resources.Cog2_24
        Me.BtnOptions.Location = New System.Drawing.Point(374, 247)
        Me.BtnOptions.Name = "BtnOptions"
        Me.BtnOptions.Size = New System.Drawing.Size(58, 62)
        Me.BtnOptions.TabIndex = 4
        Me.BtnOptions.Text = "Options"
        Me.BtnOptions.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnOptions.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Image = My.Resources.Resources.ExitForm_24
        Me.BtnExit.Location = New System.Drawing.Point(374, 451)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(58, 62)
        Me.BtnExit.TabIndex = 0
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'Lblversion
        '
        Me.Lblversion.Location = New System.Drawing.Point(9, 512)
        Me.Lblversion.Name = "Lblversion"
        Me.Lblversion.Size = New System.Drawing.Size(331, 19)
        Me.Lblversion.TabIndex = 7
        Me.Lblversion.Text = "Lblversion"
        Me.Lblversion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.GroupBox6)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.LblCaption)
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(356, 477)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Transmit options for this School"
        '
        'FrmTELSAVIA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 536)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Lblversion)
        Me.Controls.Add(Me.ChkEnableTELSAVIA)
        Me.Controls.Add(Me.BtnMonitor)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnOptions)
        Me.Controls.Add(Me.BtnTransmit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTELSAVIA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zalnevel Keyless Entry System"
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents BtnOptions As System.Windows.Forms.Button
    Friend WithEvents BtnTransmit As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnEditAdditional As System.Windows.Forms.Button
    Friend WithEvents ChkAdditionalCodes As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnEditRestricted As System.Windows.Forms.Button
    Friend WithEvents ChkRestrictedCodes As System.Windows.Forms.CheckBox
    Friend WithEvents BtnMonitor As System.Windows.Forms.Button
    Friend WithEvents ChkEnableTELSAVIA As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents RdgELVHA As System.Windows.Forms.RadioButton
    Friend WithEvents RdgELVAO As System.Windows.Forms.RadioButton
    Friend WithEvents RdgELDNI As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents RdgEDVHA As System.Windows.Forms.RadioButton
    Friend WithEvents RdgEDVAO As System.Windows.Forms.RadioButton
    Friend WithEvents RdgEDDNI As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents RdgFDVHA As System.Windows.Forms.RadioButton
    Friend WithEvents RdgFDVAO As System.Windows.Forms.RadioButton
    Friend WithEvents RdgFDDNI As System.Windows.Forms.RadioButton
    Friend WithEvents LblCaption As System.Windows.Forms.Label
    Friend WithEvents Lblversion As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CkBxEnrolled As System.Windows.Forms.CheckBox
    Friend WithEvents CkBxEmployed As System.Windows.Forms.CheckBox
End Class
