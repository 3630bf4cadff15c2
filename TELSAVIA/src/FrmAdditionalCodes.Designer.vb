<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdditionalCodes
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
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFirst = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.colLast = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.colRestrict = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCodeToTransmit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colisDirty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colisNew = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTable = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTableDisplay = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnDelete
        '
        Me.BtnDelete.Image = My.Resources.Resources.TrashSteelFull_24
        Me.BtnDelete.Location = New System.Drawing.Point(12, 388)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(58, 62)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.Text = "Delete"
        Me.BtnDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'BtnSave
        '
        Me.BtnSave.Enabled = False
        Me.BtnSave.Image = My.Resources.Resources.GreenCheckmark_24
        Me.BtnSave.Location = New System.Drawing.Point(362, 388)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(58, 62)
        Me.BtnSave.TabIndex = 3
        Me.BtnSave.Text = "Save"
        Me.BtnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Image = My.Resources.Resources.ExitForm_24
        Me.BtnExit.Location = New System.Drawing.Point(426, 388)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(58, 62)
        Me.BtnExit.TabIndex = 0
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'GridControl1
        '
        Me.GridControl1.Location = New System.Drawing.Point(12, 13)
        Me.GridControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.GridControl1.LookAndFeel.UseWindowsXPTheme = True
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1, Me.RepositoryItemTextEdit2})
        Me.GridControl1.Size = New System.Drawing.Size(472, 369)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFirst, Me.colLast, Me.colCode, Me.colRestrict, Me.colCodeToTransmit, Me.colisDirty, Me.colID, Me.colisNew, Me.colTable, Me.colTableDisplay})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        '
        'colFirst
        '
        Me.colFirst.Caption = "First"
        Me.colFirst.ColumnEdit = Me.RepositoryItemTextEdit2
        Me.colFirst.FieldName = "First"
        Me.colFirst.MaxWidth = 152
        Me.colFirst.MinWidth = 152
        Me.colFirst.Name = "colFirst"
        Me.colFirst.Visible = True
        Me.colFirst.VisibleIndex = 0
        Me.colFirst.Width = 152
        '
        'RepositoryItemTextEdit2
        '
        Me.RepositoryItemTextEdit2.AutoHeight = False
        Me.RepositoryItemTextEdit2.MaxLength = 30
        Me.RepositoryItemTextEdit2.Name = "RepositoryItemTextEdit2"
        '
        'colLast
        '
        Me.colLast.Caption = "Last"
        Me.colLast.ColumnEdit = Me.RepositoryItemTextEdit2
        Me.colLast.FieldName = "Last"
        Me.colLast.Name = "colLast"
        Me.colLast.Visible = True
        Me.colLast.VisibleIndex = 1
        Me.colLast.Width = 151
        '
        'colCode
        '
        Me.colCode.AppearanceCell.Options.UseTextOptions = True
        Me.colCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colCode.AppearanceHeader.Options.UseTextOptions = True
        Me.colCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colCode.Caption = "Code"
        Me.colCode.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.colCode.FieldName = "Code"
        Me.colCode.MaxWidth = 75
        Me.colCode.MinWidth = 75
        Me.colCode.Name = "colCode"
        Me.colCode.Visible = True
        Me.colCode.VisibleIndex = 2
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'colRestrict
        '
        Me.colRestrict.AppearanceHeader.Options.UseTextOptions = True
        Me.colRestrict.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRestrict.Caption = "Disabled"
        Me.colRestrict.FieldName = "Restrict"
        Me.colRestrict.MaxWidth = 80
        Me.colRestrict.MinWidth = 80
        Me.colRestrict.Name = "colRestrict"
        Me.colRestrict.Visible = True
        Me.colRestrict.VisibleIndex = 3
        Me.colRestrict.Width = 80
        '
        'colCodeToTransmit
        '
        Me.colCodeToTransmit.FieldName = "CodeToTransmit"
        Me.colCodeToTransmit.Name = "colCodeToTransmit"
        '
        'colisDirty
        '
        Me.colisDirty.FieldName = "isDirty"
        Me.colisDirty.Name = "colisDirty"
        Me.colisDirty.OptionsColumn.ReadOnly = True
        '
        'colID
        '
        Me.colID.FieldName = "ID"
        Me.colID.Name = "colID"
        '
        'colisNew
        '
        Me.colisNew.FieldName = "isNew"
        Me.colisNew.Name = "colisNew"
        Me.colisNew.OptionsColumn.ReadOnly = True
        '
        'colTable
        '
        Me.colTable.FieldName = "Table"
        Me.colTable.Name = "colTable"
        Me.colTable.OptionsColumn.ReadOnly = True
        '
        'colTableDisplay
        '
        Me.colTableDisplay.FieldName = "TableDisplay"
        Me.colTableDisplay.Name = "colTableDisplay"
        Me.colTableDisplay.OptionsColumn.ReadOnly = True
        '
        'FrmAdditionalCodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 462)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.BtnExit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAdditionalCodes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Additional Codes"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnSave As Button
    Friend WithEvents BtnExit As Button
    Friend WithEvents BtnDelete As Button
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFirst As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLast As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRestrict As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCodeToTransmit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colisDirty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colisNew As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTable As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTableDisplay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
End Class
