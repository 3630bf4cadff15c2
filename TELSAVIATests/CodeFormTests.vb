Imports DevExpress.XtraGrid
Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' The additional and restricted code forms on the grid stand-in, and the rules of their
''' validation, duplicate check and saving.
''' </summary>
Public Class CodeFormTests
    ''' <summary>
    ''' Types into a cell of the grid one character at a time, as a user does, and leaves the cell.
    ''' </summary>
    Private Shared Sub Type(grid As GridControl, row As Integer, column As Integer, text As String)
        ' The grid's first child control is a DataGridView, and cells are addressed by plain row
        ' and column indexes on it rather than through the grid view.
        Dim cells = CType(grid.Controls(0), DataGridView)
        cells.Focus()
        cells.CurrentCell = cells.Rows(row).Cells(column)
        ' Focus and the current cell are set first so that BeginEdit opens that cell; the cast
        ' below works only while a text cell is in edit mode.
        cells.BeginEdit(True)
        Dim box = CType(cells.EditingControl, TextBox)
        ' Clearing first makes the typed text replace the cell's old value instead of being
        ' appended to it.
        box.Text = String.Empty
        ' Setting Text once per character raises a text change for each step, so code that reacts
        ' to single keystrokes sees each of them.
        For Each c In text
            box.Text &= c
            box.SelectionStart = box.Text.Length
        Next
        ' Ending the edit commits the value to the cell and leaves it.
        cells.EndEdit()
    End Sub

    ''' <summary>
    ''' Counts every grid row, including the empty last row that new entries are typed into; with
    ''' three saved codes this gives 4.
    ''' </summary>
    Private Shared Function Rows(grid As GridControl) As Integer
        Return CType(grid.Controls(0), DataGridView).Rows.Count
    End Function

    ''' <summary>
    ''' Reloads the lists from the database so the result shows what was saved, not what a form
    ''' holds. Each entry becomes its non-empty parts joined by spaces, e.g. "Ann", "Lee", "4321"
    ''' gives "Ann Lee 4321", and an empty part is skipped, as in "Stolen card 8643".
    ''' </summary>
    Private Shared Function SavedCodes(table As ListUsage) As List(Of String)
        CodeLists.LoadLists(New TELSAVIASettings(1), False, False)
        Return If(table = ListUsage.Additional, CodeLists.AdditionalCodes, CodeLists.RestrictedCodes).
            Select(Function(i) String.Join(" ", {i.First, i.Last, i.Code}.Where(Function(v) v <> ""))).ToList()
    End Function

    <Fact>
    Public Sub AdditionalCodesAreAddedEditedDeletedAndSaved()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim main = StartMain(database)
                       main.ChkAdditionalCodes.Checked = True
                       ' This body is handed over before the click that opens the form, so it runs
                       ' against the form once that click shows it.
                       Ui.WhenShown(Of FrmAdditionalCodes)(Sub(f)
                                                               Assert.Equal({"First", "Last", "Code", "Disabled"}, CType(f.GridControl1.Controls(0), DataGridView).Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
                                                               Assert.Equal(4, Rows(f.GridControl1))
                                                               ' Save stays disabled until a cell has been edited.
                                                               Assert.False(f.BtnSave.Enabled)
                                                               Type(f.GridControl1, 3, 0, "Ann")
                                                               Type(f.GridControl1, 3, 1, "Lee")
                                                               ' The letter in "43a21" is dropped from the stored
                                                               ' code, which leaves "4321".
                                                               Type(f.GridControl1, 3, 2, "43a21")
                                                               Assert.True(f.BtnSave.Enabled)
                                                               Assert.Equal("4321", f.GridView1.GetRow(3).Code)
                                                               ' Row 1 starts as Night Cleaner 1313, so this makes
                                                               ' it 1919.
                                                               Type(f.GridControl1, 1, 2, "1919")
                                                               ' Moving focus off row 3 is accepted without a
                                                               ' prompt because that row has a first name, a last
                                                               ' name and a code.
                                                               f.GridView1.FocusedRowHandle = 0
                                                               Assert.Equal(0, f.GridView1.FocusedRowHandle)
                                                               Assert.True(f.BtnDelete.Enabled, "delete enabled")
                                                               ' The answer is queued before the click so that the
                                                               ' delete confirmation is answered Yes; row 0, Front
                                                               ' Office, is removed.
                                                               Ui.Answer("Yes")
                                                               f.BtnDelete.PerformClick()
                                                               f.BtnSave.PerformClick()
                                                               Assert.False(f.BtnSave.Enabled)
                                                               f.BtnExit.PerformClick()
                                                           End Sub)
                       main.BtnEditAdditional.PerformClick()
                       ' This is the only message in the first session, so the complete new row
                       ' raised no validation prompt.
                       Assert.Equal({"Are you sure you want to delete the selected item?"}, Ui.Messages)
                       ' A second opening in the same session edits and saves as the first did.
                       Ui.WhenShown(Of FrmAdditionalCodes)(Sub(f)
                                                               ' After the deletion, row 0 is the former Night
                                                               ' Cleaner entry, which becomes Day Cleaner 1919 in
                                                               ' the saved list.
                                                               Type(f.GridControl1, 0, 0, "Day")
                                                               f.BtnSave.PerformClick()
                                                               f.BtnExit.PerformClick()
                                                           End Sub)
                       main.BtnEditAdditional.PerformClick()
                       Assert.Equal({"Day Cleaner 1919", "Summer Painter 1515", "Ann Lee 4321"}, SavedCodes(ListUsage.Additional))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ARowWithoutAFirstNameOrANumericCodeIsRefusedWhenLeft()
        Ui.Run(Sub()
                   Using database As New Database
                       CodeLists.LoadLists(New TELSAVIASettings(1), False, False)
                       ' Four digits is the code length that the validation in this test is
                       ' checked against.
                       TELSAVIASettings.NumDigits = 4
                       Using f As New FrmAdditionalCodes(1)
                           f.Show()
                           Type(f.GridControl1, 3, 1, "Lee")
                           Ui.Answer("Yes")
                           f.GridView1.FocusedRowHandle = 0
                           ' The prompt comes after the focus change, so the test waits. The Yes
                           ' answer puts focus back on the incomplete row, in edit mode, at the
                           ' missing first name column.
                           Ui.WaitUntil(Function() Ui.Messages.Count = 1 AndAlso f.GridView1.FocusedRowHandle = 3 AndAlso f.GridView1.IsEditing)
                           Assert.Equal("The first name value is missing! Do you want to correct the record?", Ui.Messages(0))
                           Assert.Same(f.colFirst, f.GridView1.FocusedColumn)
                           Type(f.GridControl1, 3, 0, "Ann")
                           ' Answering No to the invalid-code prompt drops the row instead of
                           ' returning to it.
                           Ui.Answer("No")
                           f.GridView1.FocusedRowHandle = 0
                           Ui.WaitUntil(Function() Ui.Messages.Count = 2)
                           Assert.Equal("The code is invalid! Do you want to correct the record?", Ui.Messages(1))
                           ' The row count falls back to the three saved rows, and the dropped row
                           ' never reaches the loaded lists.
                           Ui.WaitUntil(Function() f.GridView1.DataRowCount = 3)
                           Assert.DoesNotContain(CodeLists.AdditionalCodes, Function(i) i.First = "Ann")
                       End Using
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ACodeInUseIsRefusedOnSaveAndNoOnCloseDropsTheEdits()
        Ui.Run(Sub()
                   Using database As New Database
                       StartMain(database)
                       CodeLists.LoadLists(New TELSAVIASettings(1), False, False)
                       Using f As New FrmAdditionalCodes(1)
                           f.Show()
                           ' A row that fails its validation stops the save.
                           Type(f.GridControl1, 3, 0, "Dup")
                           ' The Yes answer is used by the invalid-code prompt and keeps the row
                           ' for correcting.
                           Ui.Answer("Yes")
                           f.BtnSave.PerformClick()
                           Ui.WaitUntil(Function() Ui.Messages.Count = 1)
                           Assert.Equal("The code is invalid! Do you want to correct the record?", Ui.Messages(0))
                           Type(f.GridControl1, 3, 2, "5555")
                           f.BtnSave.PerformClick()
                           ' A code that passes validation but is reported as in use still stops
                           ' the save, and focus stays on the offending row.
                           Assert.Equal("The TELSAVIA Code '5555' is in use and cannot be duplicated.", Ui.Messages(1))
                           Assert.Equal(3, f.GridView1.FocusedRowHandle)
                           ' No to the question asked on close discards the edits, so both the
                           ' database and the loaded list keep their three entries.
                           Ui.Answer("No")
                           f.Close()
                       End Using
                       Assert.Equal({"Front Office 1212", "Night Cleaner 1313", "Summer Painter 1515"}, SavedCodes(ListUsage.Additional))
                       Assert.Equal(3, CodeLists.AdditionalCodes.Count)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ASaveThatFailsOnCloseKeepsTheFormOpenWithItsEdits()
        Ui.Run(Sub()
                   Using database As New Database
                       CodeLists.LoadLists(New TELSAVIASettings(1), False, False)
                       TELSAVIASettings.NumDigits = 4
                       Using additional As New FrmAdditionalCodes(1), restricted As New FrmRestrictedCodes(1)
                           For Each f As Form In New Form() {additional, restricted}
                               f.Show()
                               ' The loop treats both forms as plain Form, so the grid is reached
                               ' through its field name rather than a typed member.
                               Type(CType(Ui.Field(f, "_GridControl1"), GridControl), 0, 0, "Changed")
                               ' This connection string points at an address that cannot be
                               ' reached and uses a two-second timeout, so the save answered Yes
                               ' on close fails and the form has to stay open.
                               Constants.ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=2;Encrypt=False"
                               Ui.Answer("Yes")
                               f.Close()
                               Assert.True(f.Visible)
                               ' With the real connection restored, the second close saves the
                               ' edits that the form kept.
                               Constants.ConnectionString = database.ConnectionString
                               Ui.Answer("Yes")
                               f.Close()
                           Next
                       End Using
                       ' Row 0 of each list is changed: Front Office becomes Changed Office, and
                       ' the only restricted code becomes Changed 1414.
                       Assert.Equal("Changed Office 1212", SavedCodes(ListUsage.Additional)(0))
                       Assert.Equal({"Changed 1414"}, SavedCodes(ListUsage.Restricted))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RestrictedCodesAreAddedDeletedAndSaved()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim main = StartMain(database)
                       main.ChkRestrictedCodes.Checked = True
                       Ui.WhenShown(Of FrmRestrictedCodes)(Sub(f)
                                                               Assert.Equal({"Reason", "Code"}, CType(f.GridControl1.Controls(0), DataGridView).Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
                                                               ' Row 1 is the empty new row, because one restricted
                                                               ' code already exists.
                                                               Type(f.GridControl1, 1, 0, "Stolen card")
                                                               Type(f.GridControl1, 1, 1, "8642")
                                                               f.GridView1.FocusedRowHandle = 0
                                                               Ui.Answer("Yes")
                                                               ' This deletes the existing restricted code in row
                                                               ' 0, so only the new entry remains.
                                                               f.BtnDelete.PerformClick()
                                                               Ui.Answer("Yes")
                                                               f.BtnExit.PerformClick()
                                                           End Sub)
                       main.BtnEditRestricted.PerformClick()
                       ' Exiting with unsaved changes asks whether to save them, and the queued
                       ' Yes saves them.
                       Assert.Equal("Do you want to save your changes?", Ui.Messages.Last())
                       Ui.WhenShown(Of FrmRestrictedCodes)(Sub(f)
                                                               ' Row 0 is now the Stolen card entry, and its code
                                                               ' is changed from 8642 to 8643 before saving.
                                                               Type(f.GridControl1, 0, 1, "8643")
                                                               f.BtnSave.PerformClick()
                                                               f.BtnExit.PerformClick()
                                                           End Sub)
                       main.BtnEditRestricted.PerformClick()
                       Assert.Equal({"Stolen card 8643"}, SavedCodes(ListUsage.Restricted))
                   End Using
               End Sub)
    End Sub
End Class
