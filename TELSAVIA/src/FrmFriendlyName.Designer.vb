<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFriendlyName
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblSerialCaption = New System.Windows.Forms.Label()
        Me.LblSerialNumber = New System.Windows.Forms.Label()
        Me.LblNameCaption = New System.Windows.Forms.Label()
        Me.TxtFriendlyName = New System.Windows.Forms.TextBox()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblSerialCaption
        '
        Me.LblSerialCaption.AutoSize = True
        Me.LblSerialCaption.Location = New System.Drawing.Point(12, 15)
        Me.LblSerialCaption.Name = "LblSerialCaption"
        Me.LblSerialCaption.Text = "Serial Number:"
        '
        'LblSerialNumber
        '
        Me.LblSerialNumber.AutoSize = True
        Me.LblSerialNumber.Location = New System.Drawing.Point(100, 15)
        Me.LblSerialNumber.Name = "LblSerialNumber"
        '
        'LblNameCaption
        '
        Me.LblNameCaption.AutoSize = True
        Me.LblNameCaption.Location = New System.Drawing.Point(12, 45)
        Me.LblNameCaption.Name = "LblNameCaption"
        Me.LblNameCaption.Text = "Friendly Name:"
        '
        'TxtFriendlyName
        '
        Me.TxtFriendlyName.Location = New System.Drawing.Point(100, 42)
        Me.TxtFriendlyName.MaxLength = 50
        Me.TxtFriendlyName.Name = "TxtFriendlyName"
        Me.TxtFriendlyName.Size = New System.Drawing.Size(220, 20)
        Me.TxtFriendlyName.TabIndex = 0
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(164, 76)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 23)
        Me.BtnSave.TabIndex = 1
        Me.BtnSave.Text = "Save"
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(245, 76)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 2
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'FrmFriendlyName
        '
        Me.AcceptButton = Me.BtnSave
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(332, 111)
        Me.Controls.Add(Me.LblSerialCaption)
        Me.Controls.Add(Me.LblSerialNumber)
        Me.Controls.Add(Me.LblNameCaption)
        Me.Controls.Add(Me.TxtFriendlyName)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.BtnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFriendlyName"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "TELSAVIA Friendly Name"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblSerialCaption As System.Windows.Forms.Label
    Friend WithEvents LblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents LblNameCaption As System.Windows.Forms.Label
    Friend WithEvents TxtFriendlyName As System.Windows.Forms.TextBox
    Friend WithEvents BtnSave As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
End Class
