<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOptions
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CboSerialPort = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CboCodeEntryDelay = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CboRingDoorBell = New System.Windows.Forms.ComboBox()
        Me.CboAnnouncementBell = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CboGuestDoorBell = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Rdo6Digits = New System.Windows.Forms.RadioButton()
        Me.Rdo5Digits = New System.Windows.Forms.RadioButton()
        Me.Rdo4Digits = New System.Windows.Forms.RadioButton()
        Me.Rdo3Digits = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtIAmSure = New System.Windows.Forms.TextBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CboUnlockDoor = New System.Windows.Forms.ComboBox()
        Me.CboWaitFor = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnSetName = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.CboSerialPort)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(231, 70)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Serial Port"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(157, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The TELSAVIA Unit is connected to..."
        '
        'CboSerialPort
        '
        Me.CboSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboSerialPort.FormattingEnabled = True
        Me.CboSerialPort.Items.AddRange(New Object() {"None Selected"})
        Me.CboSerialPort.Location = New System.Drawing.Point(21, 33)
        Me.CboSerialPort.Name = "CboSerialPort"
        Me.CboSerialPort.Size = New System.Drawing.Size(188, 21)
        Me.CboSerialPort.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CboCodeEntryDelay)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 88)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(231, 70)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Code Entry Delay"
        '
        'CboCodeEntryDelay
        '
        Me.CboCodeEntryDelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboCodeEntryDelay.FormattingEnabled = True
        Me.CboCodeEntryDelay.Items.AddRange(New Object() {"Key is not pressed in 3 seconds", "Key is not pressed in 4 seconds", "Key is not pressed in 5 seconds", "Key is not pressed in 6 seconds", "Key is not pressed in 7 seconds", "Key is not pressed in 8 seconds", "Key is not pressed in 9 seconds", "Key is not pressed in 10 seconds", "Key is not pressed in 15 seconds"})
        Me.CboCodeEntryDelay.Location = New System.Drawing.Point(21, 33)
        Me.CboCodeEntryDelay.Name = "CboCodeEntryDelay"
        Me.CboCodeEntryDelay.Size = New System.Drawing.Size(188, 21)
        Me.CboCodeEntryDelay.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(21, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(175, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Reset the Code Entry Process if a..."
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CboRingDoorBell)
        Me.GroupBox3.Controls.Add(Me.CboAnnouncementBell)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.CboGuestDoorBell)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 164)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(231, 162)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Door Bell"
        '
        'CboRingDoorBell
        '
        Me.CboRingDoorBell.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboRingDoorBell.FormattingEnabled = True
        Me.CboRingDoorBell.Items.AddRange(New Object() {"an incorrect code 2 times", "an incorrect code 3 times", "an incorrect code 4 times", "an incorrect code 5 times"})
        Me.CboRingDoorBell.Location = New System.Drawing.Point(21, 119)
        Me.CboRingDoorBell.Name = "CboRingDoorBell"
        Me.CboRingDoorBell.Size = New System.Drawing.Size(188, 21)
        Me.CboRingDoorBell.TabIndex = 5
        '
        'CboAnnouncementBell
        '
        Me.CboAnnouncementBell.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboAnnouncementBell.FormattingEnabled = True
        Me.CboAnnouncementBell.Items.AddRange(New Object() {"Turned Off", "On with a 1 second delay", "On with a 2 second delay", "On with a 3 second delay", "On with a 4 second delay", "On with a 5 second delay", "On with a 8 second delay", "On with a 10 second delay"})
        Me.CboAnnouncementBell.Location = New System.Drawing.Point(21, 79)
        Me.CboAnnouncementBell.Name = "CboAnnouncementBell"
        Me.CboAnnouncementBell.Size = New System.Drawing.Size(188, 21)
        Me.CboAnnouncementBell.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(21, 63)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(118, 13)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Announcement Bell is..."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(21, 103)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(165, 13)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Ring the Door Bell if user enters..."
        '
        'CboGuestDoorBell
        '
        Me.CboGuestDoorBell.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboGuestDoorBell.FormattingEnabled = True
        Me.CboGuestDoorBell.Items.AddRange(New Object() {"Working", "Turned Off"})
        Me.CboGuestDoorBell.Location = New System.Drawing.Point(21, 39)
        Me.CboGuestDoorBell.Name = "CboGuestDoorBell"
        Me.CboGuestDoorBell.Size = New System.Drawing.Size(188, 21)
        Me.CboGuestDoorBell.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(21, 23)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Guest Door Bell is..."
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.Rdo6Digits)
        Me.GroupBox4.Controls.Add(Me.Rdo5Digits)
        Me.GroupBox4.Controls.Add(Me.Rdo4Digits)
        Me.GroupBox4.Controls.Add(Me.Rdo3Digits)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.TxtIAmSure)
        Me.GroupBox4.Location = New System.Drawing.Point(249, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(239, 208)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Number of Digits in Entry Code"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(7, 22)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(227, 35)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "If you reduce the number of digits in a code to fewer digits, the leading digit(s)" & _
        " will be erased!"
        '
        'Rdo6Digits
        '
        Me.Rdo6Digits.AutoSize = True
        Me.Rdo6Digits.Enabled = False
        Me.Rdo6Digits.Location = New System.Drawing.Point(23, 168)
        Me.Rdo6Digits.Name = "Rdo6Digits"
        Me.Rdo6Digits.Size = New System.Drawing.Size(192, 17)
        Me.Rdo6Digits.TabIndex = 6
        Me.Rdo6Digits.Text = "6 Digits (1,000,000 Possible Codes)"
        Me.Rdo6Digits.UseVisualStyleBackColor = True
        '
        'Rdo5Digits
        '
        Me.Rdo5Digits.AutoSize = True
        Me.Rdo5Digits.Enabled = False
        Me.Rdo5Digits.Location = New System.Drawing.Point(23, 145)
        Me.Rdo5Digits.Name = "Rdo5Digits"
        Me.Rdo5Digits.Size = New System.Drawing.Size(183, 17)
        Me.Rdo5Digits.TabIndex = 5
        Me.Rdo5Digits.Text = "5 Digits (100,000 Possible Codes)"
        Me.Rdo5Digits.UseVisualStyleBackColor = True
        '
        'Rdo4Digits
        '
        Me.Rdo4Digits.AutoSize = True
        Me.Rdo4Digits.Checked = True
        Me.Rdo4Digits.Enabled = False
        Me.Rdo4Digits.Location = New System.Drawing.Point(23, 122)
        Me.Rdo4Digits.Name = "Rdo4Digits"
        Me.Rdo4Digits.Size = New System.Drawing.Size(177, 17)
        Me.Rdo4Digits.TabIndex = 4
        Me.Rdo4Digits.TabStop = True
        Me.Rdo4Digits.Text = "4 Digits (10,000 Possible Codes)"
        Me.Rdo4Digits.UseVisualStyleBackColor = True
        '
        'Rdo3Digits
        '
        Me.Rdo3Digits.AutoSize = True
        Me.Rdo3Digits.Enabled = False
        Me.Rdo3Digits.Location = New System.Drawing.Point(23, 99)
        Me.Rdo3Digits.Name = "Rdo3Digits"
        Me.Rdo3Digits.Size = New System.Drawing.Size(171, 17)
        Me.Rdo3Digits.TabIndex = 3
        Me.Rdo3Digits.Text = "3 Digits (1,000 Possible Codes)"
        Me.Rdo3Digits.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(187, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Type 'I am sure' to activate selections:"
        '
        'TxtIAmSure
        '
        Me.TxtIAmSure.Location = New System.Drawing.Point(23, 73)
        Me.TxtIAmSure.MaxLength = 10
        Me.TxtIAmSure.Name = "TxtIAmSure"
        Me.TxtIAmSure.Size = New System.Drawing.Size(184, 20)
        Me.TxtIAmSure.TabIndex = 2
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CboUnlockDoor)
        Me.GroupBox5.Controls.Add(Me.CboWaitFor)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Controls.Add(Me.Label5)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Location = New System.Drawing.Point(249, 226)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(234, 100)
        Me.GroupBox5.TabIndex = 4
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Door Controller"
        '
        'CboUnlockDoor
        '
        Me.CboUnlockDoor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboUnlockDoor.FormattingEnabled = True
        Me.CboUnlockDoor.Items.AddRange(New Object() {"1 second", "2 seconds", "3 seconds", "4 seconds", "5 seconds", "8 seconds", "10 seconds"})
        Me.CboUnlockDoor.Location = New System.Drawing.Point(120, 65)
        Me.CboUnlockDoor.Name = "CboUnlockDoor"
        Me.CboUnlockDoor.Size = New System.Drawing.Size(82, 21)
        Me.CboUnlockDoor.TabIndex = 4
        '
        'CboWaitFor
        '
        Me.CboWaitFor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboWaitFor.FormattingEnabled = True
        Me.CboWaitFor.Items.AddRange(New Object() {"None", "1 second", "2 seconds", "3 seconds", "4 seconds", "5 seconds", "8 seconds", "10 seconds"})
        Me.CboWaitFor.Location = New System.Drawing.Point(32, 65)
        Me.CboWaitFor.Name = "CboWaitFor"
        Me.CboWaitFor.Size = New System.Drawing.Size(82, 21)
        Me.CboWaitFor.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(120, 49)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Unlock Door for"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(32, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Wait for"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(32, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "When a correct code is entered:"
        '
        'BtnSave
        '
        Me.BtnSave.Enabled = False
        Me.BtnSave.Image = My.Resources.Resources.GreenCheckmark_24
        Me.BtnSave.Location = New System.Drawing.Point(494, 196)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(58, 62)
        Me.BtnSave.TabIndex = 6
        Me.BtnSave.Text = "Save"
        Me.BtnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Image = My.Resources.Resources.ExitForm_24
        Me.BtnExit.Location = New System.Drawing.Point(494, 264)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(58, 62)
        Me.BtnExit.TabIndex = 7
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'BtnSetName
        '
        Me.BtnSetName.Image = My.Resources.Resources.Edit_24
        Me.BtnSetName.Location = New System.Drawing.Point(494, 128)
        Me.BtnSetName.MaximumSize = New System.Drawing.Size(58, 62)
        Me.BtnSetName.Name = "BtnSetName"
        Me.BtnSetName.Size = New System.Drawing.Size(58, 62)
        Me.BtnSetName.TabIndex = 5
        Me.BtnSetName.Text = "Set Name"
        Me.BtnSetName.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSetName.UseVisualStyleBackColor = True
        '
        'FrmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 338)
        Me.Controls.Add(Me.BtnSetName)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BtnExit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "TELSAVIA Options"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents BtnExit As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CboSerialPort As ComboBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents CboCodeEntryDelay As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents CboRingDoorBell As ComboBox
    Friend WithEvents CboAnnouncementBell As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents CboGuestDoorBell As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Rdo6Digits As RadioButton
    Friend WithEvents Rdo5Digits As RadioButton
    Friend WithEvents Rdo4Digits As RadioButton
    Friend WithEvents Rdo3Digits As RadioButton
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtIAmSure As TextBox
    Friend WithEvents CboUnlockDoor As ComboBox
    Friend WithEvents CboWaitFor As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents BtnSave As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents BtnSetName As Button
End Class
