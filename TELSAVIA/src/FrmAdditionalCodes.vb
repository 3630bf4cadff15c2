' Edits one school's additional code list in a grid bound to the list that
' CodeLists.AdditionalCodes returns. Any list change re-enables or disables Save, and Save's
' enabled state is what FormClosing treats as unsaved changes. Saving commits the pending edit and
' row validation, stops at the first code reported as a duplicate for the school, and otherwise
' hands the list to CodeLists.SaveChanges. Code input is filtered twice: keystroke by keystroke in
' the cell editor, and again when the row is committed.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TELSAVIA.Utils

Public NotInheritable Class FrmAdditionalCodes
    ''' <summary>
    ''' Declared WithEvents so the ListChanged handler below can keep the Save button in step with
    ''' edits, additions and removals.
    ''' </summary>
    Private WithEvents _codeList As BindingList(Of BasicTELSAVIAItem)
    Private _isLoaded As Boolean
    ''' <summary>
    ''' Passed to the duplicate check and to SaveChanges, so both work against the same school.
    ''' </summary>
    Private _schoolID As Integer

    Public Sub New(schoolID As Integer)
        _schoolID = schoolID
        ' This call is required by the designer.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Closing is cancelled when the save fails or the prompt is cancelled or dismissed. Choosing
    ''' No discards the pending changes through CodeLists.
    ''' </summary>
    Private Sub FrmAdditionalCodes_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If BtnSave.Enabled Then
            Select Case MessageBox.Show(Me, "Do you want to save your changes?", "Save Changes",
                                        MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Case DialogResult.Yes
                    If Not SaveEverything() Then
                        e.Cancel = True
                    End If
                Case DialogResult.No
                    CodeLists.CancelChanges(Constants.ListUsage.Additional)
                Case Else
                    e.Cancel = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' When the form has an owner, the owner's Name is passed to LaunchHelpLink instead of this
    ''' form's.
    ''' </summary>
    Private Sub FrmAdditionalCodes_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        Try
            If Owner Is Nothing Then
                TELSAVIASettings.LaunchHelpLink(Name)
            Else
                TELSAVIASettings.LaunchHelpLink(Owner.Name)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmAdditionalCodes_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Cursor = Cursors.WaitCursor
            _codeList = CodeLists.AdditionalCodes
            GridViewHelper.SetupGridControl(GridControl1)
            GridControl1.DataSource = _codeList

            GridView1.OptionsView.ShowIndicator = False
            GridView1.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            GridView1.OptionsCustomization.AllowSort = True

            ' Limits how many characters a code cell accepts while typing.
            RepositoryItemTextEdit1.MaxLength = TELSAVIASettings.NumDigits

        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _isLoaded = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        SaveEverything()
    End Sub

    Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Stops at the first dirty item. Save ends up enabled only while at least one remaining item
    ''' is dirty, so removing the last dirty item disables it again.
    ''' </summary>
    Private Sub _codeList_ListChanged(sender As Object, e As ListChangedEventArgs) Handles _codeList.ListChanged
        Dim dirty As Boolean
        For Each item In _codeList
            If item.isDirty Then
                dirty = True
                Exit For
            End If
        Next
        BtnSave.Enabled = dirty
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Try
            ' Negative handles, such as the new-item row, are not data rows and are skipped.
            If GridView1.FocusedRowHandle >= 0 Then
                GridViewHelper.HighlightFocusedRow(GridView1)
                GridView1.MakeRowVisible(GridView1.FocusedRowHandle, True)

                If MessageBox.Show(Me, "Are you sure you want to delete the selected item?", "Delete", MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Question) = DialogResult.Yes Then
                    Cursor = Cursors.WaitCursor
                    Dim item = CType(GridView1.GetFocusedRow, BasicTELSAVIAItem)
                    If item IsNot Nothing Then
                        ' The item leaves the bound list only if its own Delete reports success;
                        ' otherwise it stays visible.
                        If item.Delete Then
                            _codeList.Remove(item)
                        End If
                    End If
                Else
                    ' After a No answer, focus returns to the first column of the same row.
                    GridViewHelper.FocusCell(GridView1, GridView1.FocusedRowHandle, colFirst, False)
                End If
            End If

        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path, so the highlight from the confirmation step never stays behind.
            GridViewHelper.UnhighlightFocusedRow(GridView1)
            GridView1.MakeRowVisible(GridView1.FocusedRowHandle, True)
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when validation, the duplicate scan and the save all succeed; FormClosing
    ''' relies on that result to keep the form open after a failure.
    ''' </summary>
    Private Function SaveEverything() As Boolean
        Try
            Cursor = Cursors.WaitCursor
            ' Commits the cell being edited and the current row before checking, so a value still
            ' being typed is included. Committing the row also raises ValidateRow, and a row that
            ' fails it stops the save.
            GridView1.PostEditor()
            If Not GridView1.UpdateCurrentRow() Then Return False

            TELSAVIAHelper.Clearcodes()
            ' Rows are checked in view order. The focus is set before highlighting because
            ' FocusedRowChanged unhighlights, and the reverse order would erase the highlight
            ' straight away.
            For i = 0 To GridView1.DataRowCount - 1
                Dim item = CType(GridView1.GetRow(i), BasicTELSAVIAItem)
                If TELSAVIAHelper.isTELSAVIACodeDuplicate(item, _schoolID) Then
                    GridView1.MakeRowVisible(i, True)
                    GridView1.FocusedRowHandle = i
                    GridViewHelper.HighlightFocusedRow(GridView1)
                    MessageBox.Show($"The TELSAVIA Code '{item.Code}' is in use and cannot be duplicated.", "Duplicate Code",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            Next

            CodeLists.SaveChanges(Constants.ListUsage.Additional, _schoolID)
            GridViewHelper.UnhighlightFocusedRow(GridView1)
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try

        Return True
    End Function

    Private Sub FrmAdditionalCodes_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If GridView1.DataRowCount > 0 Then
            ' Puts the cursor in the first column of the new-item row, so a new entry can be typed
            ' right away.
            GridViewHelper.FocusCell(GridView1, DevExpress.XtraGrid.GridControl.NewItemRowHandle, colFirst, False)
        End If
    End Sub

    Private Sub GridView1_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        ' The new-item row has a negative handle, so Delete is disabled while it has focus.
        BtnDelete.Enabled = GridView1.FocusedRowHandle >= 0
        GridViewHelper.UnhighlightFocusedRow(GridView1)
    End Sub

    ''' <summary>
    ''' The trimmed value replaces the typed one. Empty text passes, leaving blanks to ValidateRow.
    ''' Values such as " 12 " become "12" and are accepted, while "-5" and "1.5" are rejected even
    ''' though both are numeric.
    ''' </summary>
    Private Sub RepositoryItemTextEdit1_EditValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) _
        Handles RepositoryItemTextEdit1.EditValueChanging
        e.NewValue = e.NewValue.ToString.Trim()
        If e.NewValue.ToString.Trim().Length > 0 Then
            If Not IsNumeric(e.NewValue) Then
                e.Cancel = True
                Exit Sub
            End If
            If e.NewValue.ToString.Contains("-") Then
                e.Cancel = True
                Exit Sub
            End If
            If e.NewValue.ToString.Contains(".") Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invoked through BeginInvoke from ValidateRow, so it runs only after the grid has finished
    ''' handling the invalid row.
    ''' </summary>
    Private Sub DoShowEditor()
        GridViewHelper.ShowValidationErrorAndEditor(GridView1)
    End Sub

    Private Sub GridView1_InvalidRowException(sender As Object, e As InvalidRowExceptionEventArgs) _
            Handles GridView1.InvalidRowException
        ' Suppresses the grid's own error message; the column errors set in ValidateRow are shown
        ' instead.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.NoAction
    End Sub

    ''' <summary>
    ''' The first name is checked before the code, so only one error is reported at a time.
    ''' </summary>
    Private Sub GridView1_ValidateRow(sender As Object, e As ValidateRowEventArgs) Handles GridView1.ValidateRow
        Dim item = CType(GridView1.GetFocusedRow, BasicTELSAVIAItem)
        If item IsNot Nothing Then
            ' Dots and dashes are removed here as well, which covers values that did not pass
            ' through the cell editor. For example, "12-3" becomes "123" and passes.
            If item.Code.Trim <> String.Empty Then
                item.Code = item.Code.Replace(".", "")
                item.Code = item.Code.Replace("-", "")
            End If
            If item.First.Trim() = String.Empty Then
                e.Valid = False
                GridView1.SetColumnError(colFirst, "The first name value is missing!")
                GridView1.FocusedColumn = colFirst
                BeginInvoke(New MethodInvoker(AddressOf DoShowEditor))
            ElseIf Not IsNumeric(item.Code) Then
                e.Valid = False
                GridView1.SetColumnError(colCode, "The code is invalid!")
                GridView1.FocusedColumn = colCode
                BeginInvoke(New MethodInvoker(AddressOf DoShowEditor))
            End If
        End If
    End Sub
End Class
