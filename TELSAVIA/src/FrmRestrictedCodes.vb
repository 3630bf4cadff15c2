' Edits one school's restricted code list in a grid bound directly to the shared
' CodeLists.RestrictedCodes list. Load binds the grid, and every ListChanged event rescans the
' items for isDirty to enable Save, so the Save button's enabled state also serves as the
' unsaved-edits flag that FormClosing checks. Input is filtered twice: keystrokes in the code
' editor reject non-numeric text and text containing a dash or dot, and row validation strips
' those characters and then requires a reason and a numeric code. Saving and discarding both go
' through CodeLists with the Restricted usage, and saving also passes the school ID given to the
' constructor.
Imports TELSAVIA.Utils
Imports DevExpress.XtraGrid.Views.Grid

Public NotInheritable Class FrmRestrictedCodes


    ''' <summary>
    ''' Declared WithEvents so its ListChanged drives the Save button; it stays unset until Load
    ''' runs, so there is no dirty tracking before then.
    ''' </summary>
    Private WithEvents _codeList As BindingList(Of BasicTELSAVIAItem)

    Private _isLoaded As Boolean

    ''' <summary>
    ''' Passed unchanged to CodeLists.SaveChanges.
    ''' </summary>
    Private _schoolID As Integer

    Public Sub New(ByVal schoolID As Integer)
        _schoolID = schoolID
        InitializeComponent()

    End Sub

    Private Sub FrmRestrictedCodes_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Save is enabled only while some item is dirty, so a form with no edits closes without
        ' asking.
        If BtnSave.Enabled Then
            Select Case MessageBox.Show(Me, "Do you want to save your changes?", "Save Changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Case Windows.Forms.DialogResult.Yes
                    ' A failed save keeps the form open with the edits.
                    If Not SaveEverything() Then e.Cancel = True
                ' No discards the pending Restricted edits through CodeLists before the form
                ' closes; Cancel or dismissing the box keeps the form open.
                Case System.Windows.Forms.DialogResult.No
                    CodeLists.CancelChanges(Constants.ListUsage.Restricted)
                Case Else
                    e.Cancel = True
            End Select
        End If
    End Sub

    Private Sub FrmRestrictedCodes_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        Try
            ' The help link is keyed by the owner form's name when there is one, otherwise by this
            ' form's name.
            If Owner Is Nothing Then
                TELSAVIASettings.LaunchHelpLink(Me.Name)
            Else
                TELSAVIASettings.LaunchHelpLink(Owner.Name)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmRestrictedCodes_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            _isLoaded = True

            Me.Cursor = Cursors.WaitCursor

            ' This is the CodeLists list itself, so grid edits change the shared items directly.
            _codeList = CodeLists.RestrictedCodes

            GridViewHelper.SetupGridControl(GridControl1)
            GridControl1.DataSource = _codeList

            GridView1.OptionsView.ShowIndicator = False
            GridView1.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom

            GridView1.OptionsCustomization.AllowSort = True

            ' Limits how many characters can be typed into a code cell.
            RepositoryItemTextEdit1.MaxLength = TELSAVIASettings.NumDigits

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub _codeList_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles _codeList.ListChanged
        Dim dirty As Boolean
        ' Stops at the first dirty item; an empty list or a list with no dirty items disables
        ' Save.
        For Each k As BasicTELSAVIAItem In _codeList
            If k.isDirty Then
                dirty = True
                Exit For
            End If
        Next
        BtnSave.Enabled = dirty
    End Sub

    Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Try
            ' A negative handle means no data row is focused, so there is nothing to delete.
            If GridView1.FocusedRowHandle < 0 Then Exit Sub

            GridViewHelper.HighlightFocusedRow(GridView1)
            GridView1.MakeRowVisible(GridView1.FocusedRowHandle, True)

            If MessageBox.Show(Me, "Are you sure you want to delete the selected item?", "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Me.Cursor = Cursors.WaitCursor

                Dim k As BasicTELSAVIAItem = DirectCast(GridView1.GetFocusedRow, BasicTELSAVIAItem)
                If k IsNot Nothing Then

                    ' The row leaves the bound list only when Delete reports success; otherwise it
                    ' stays visible.
                    If k.Delete() Then
                        _codeList.Remove(k)
                    End If
                End If
            Else
                ' On No, focus returns to the first column of the same row.
                GridViewHelper.FocusCell(GridView1, GridView1.FocusedRowHandle, colFirst, False)
            End If

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Runs on every path, so the highlight set before the prompt is always cleared.
            GridViewHelper.UnhighlightFocusedRow(GridView1)
            GridView1.MakeRowVisible(GridView1.FocusedRowHandle, True)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        SaveEverything()
    End Sub

    ''' <summary>
    ''' Returns False after showing the error, which lets FormClosing keep the form open; returns
    ''' True otherwise.
    ''' </summary>
    Private Function SaveEverything() As Boolean
        Try
            Me.Cursor = Cursors.WaitCursor

            CodeLists.SaveChanges(Constants.ListUsage.Restricted, _schoolID)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            Me.Cursor = Cursors.Default
        End Try
        Return True
    End Function

    Private Sub FrmRestrictedCodes_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles Me.QueryAccessibilityHelp
        If GridView1.DataRowCount > 0 Then
            GridViewHelper.FocusCell(GridView1, -2147483647, colFirst, False)
        End If
    End Sub

    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If GridView1.FocusedRowHandle < 0 Then
            BtnDelete.Enabled = False
        Else
            BtnDelete.Enabled = True
        End If
    End Sub

    Private Sub GridView1_InvalidRowException(sender As Object, e As DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs) Handles GridView1.InvalidRowException
        ' Suppresses the grid's own invalid-row message, because ValidateRow already marks the
        ' column error and reopens the editor.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.NoAction
    End Sub

    Private Sub GridView1_ValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles GridView1.ValidateRow

        Dim k As BasicTELSAVIAItem = DirectCast(GridView1.GetFocusedRow(), BasicTELSAVIAItem)
        If k Is Nothing Then Exit Sub

        ' Separators are stripped before the numeric check, so "12.3-4" is stored as "1234".
        If Not k.Code.Trim() = String.Empty Then
            k.Code = k.Code.Replace(".", "")
            k.Code = k.Code.Replace("-", "")
        End If

        ' The reason is checked first, so a row missing both values reports the reason error.
        If k.First.Trim = String.Empty Then
            e.Valid = False
            GridView1.SetColumnError(colFirst, "The reason value is missing!")
            GridView1.FocusedColumn = colFirst
            ' BeginInvoke defers opening the editor until the ValidateRow event has finished.
            BeginInvoke(New MethodInvoker(AddressOf DoShowEditor))
            Exit Sub
        End If


        ' An empty code fails here too, since IsNumeric returns False for an empty string.
        If Not IsNumeric(k.Code) Then
            e.Valid = False
            GridView1.SetColumnError(colCode, "The code is invalid!")
            GridView1.FocusedColumn = colCode
            BeginInvoke(New MethodInvoker(AddressOf DoShowEditor))
            Exit Sub
        End If

    End Sub

    Private Sub DoShowEditor()
        GridViewHelper.ShowValidationErrorAndEditor(GridView1)
    End Sub

    Private Sub RepositoryItemTextEdit1_EditValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles RepositoryItemTextEdit1.EditValueChanging
        ' A blank value passes, so a cell can be cleared; "12a" fails IsNumeric, and "-5" and
        ' "1.5" pass IsNumeric but are rejected by the dash and dot checks.
        e.NewValue = e.NewValue.ToString.Trim
        If e.NewValue.ToString.Trim.Length > 0 Then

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

End Class
