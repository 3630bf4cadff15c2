Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TELSAVIA.Utils

Public NotInheritable Class GridViewHelper
    Public Sub New()

    End Sub

#Region "Private Fields"
    ''' <summary>
    ''' Keyed by the top-level form's Name, so forms sharing a Name share one entry.
    ''' </summary>
    Private Shared _gridHookCache As New Dictionary(Of String, GridHelperHook)
#End Region


    ''' <summary>
    ''' This is a value type. Copies read from the cache must be written back to take effect.
    ''' </summary>
    Private Structure GridHelperHook
        ''' <summary>
        ''' Called by various events to enable the save button if there are unsaved changes. 
        ''' </summary>
        Friend SaveButtonDirtyEnablerDelegate As MethodInvoker
        Friend SaveButton As Button
    End Structure

#Region "Public Methods"

    ''' <summary>
    ''' Primary method to setup standard keypath controls.
    ''' </summary>
    ''' <param name="grid"></param>
    Public Shared Sub SetupGridControl(grid As GridControl)
        If grid Is Nothing Then Throw New ArgumentNullException("grid")

        ' The hook is created only when the grid is already parented on a Form. Calling this
        ' earlier skips the cache entry, so the dirty checker never runs for that grid.
        Dim hasFormHook As Boolean = grid.TopLevelControl IsNot Nothing AndAlso _
            TypeOf grid.TopLevelControl Is Form
        Dim hostForm As Form
        If hasFormHook Then
            hostForm = CType(grid.TopLevelControl, Form)
            SyncLock _gridHookCache
                Dim hook As GridHelperHook
                If Not _gridHookCache.ContainsKey(hostForm.Name) Then
                    hook = New GridHelperHook
                Else
                    hook = _gridHookCache.Item(hostForm.Name)
                End If
                ' Each setup clears any delegate and button set earlier for this form.
                hook.SaveButtonDirtyEnablerDelegate = Nothing
                hook.SaveButton = Nothing
                ' Writes the modified copy back, because changing the structure alone does not
                ' touch the dictionary.
                _gridHookCache.Item(hostForm.Name) = hook
            End SyncLock
        End If

        ' Perform generic setup for all VIEWS on the grid
        For Each view As GridView In grid.ViewCollection
            SetupGridView(view)
        Next

        ' Hook generic events
        AddHandler grid.ProcessGridKey, AddressOf GenericProcessKeyHandler
        ' Removes the form's cache entry when the grid's handle goes away.
        If hasFormHook Then AddHandler grid.HandleDestroyed, AddressOf GenericGridHandleDestroyed
    End Sub


    ''' <summary>
    ''' Configures the current XtraGrid to the standard TELSAVIA look and feel. Using default setting values set at design time will not be adequate
    ''' to maintain consistency across the application.
    ''' </summary>
    ''' <param name="view">Current instance of XtraGrid to adjust</param>
    ''' <remarks>You don't have to call this method unless you manually create a detail view.</remarks>
    Private Shared Sub SetupGridView(view As GridView)
        If view Is Nothing Then
            Throw New ArgumentOutOfRangeException("view")
        End If

        view.FocusRectStyle = DrawFocusRectStyle.RowFocus

        view.RowHeight = 22
        view.ShowButtonMode = ShowButtonModeEnum.ShowForFocusedCell
        view.ScrollStyle = ScrollStyleFlags.LiveVertScroll
        ' Detail views keep this. Master views switch to Auto further down.
        view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always

        ' If you don't want to turn them off entirely, we manually call this when necessary
        view.OptionsBehavior.AutoSelectAllInEditor = False
        view.OptionsBehavior.CacheValuesOnRowUpdating = DevExpress.Data.CacheRowValuesMode.CacheAll

        ' Customize the behavior of the control in the designer instead of code if you 
        ' turn the options below back to true.
        view.OptionsCustomization.AllowColumnMoving = False
        view.OptionsCustomization.AllowFilter = False
        view.OptionsCustomization.AllowGroup = False

        view.OptionsCustomization.AllowSort = False
        view.OptionsCustomization.AllowColumnResizing = False

        If view.IsDetailView Then
            view.OptionsDetail.AllowExpandEmptyDetails = True
            view.OptionsDetail.AllowOnlyOneMasterRowExpanded = True
        Else
            view.OptionsDetail.ShowDetailTabs = False
            view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        End If

        view.OptionsFilter.AllowFilterEditor = False
        view.OptionsMenu.EnableColumnMenu = False
        view.OptionsMenu.EnableFooterMenu = False
        view.OptionsMenu.EnableGroupPanelMenu = False
        view.OptionsNavigation.EnterMoveNextColumn = True
        view.OptionsPrint.ExpandAllDetails = True
        view.OptionsPrint.PrintDetails = True
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        view.OptionsView.ShowGroupPanel = False

        view.Appearance.Row.BackColor = Color.White
        view.Appearance.FocusedRow.BackColor = Color.White
        view.Appearance.HideSelectionRow.BackColor = Color.White
        view.Appearance.FocusedCell.BackColor = Color.White
        view.Appearance.Row.ForeColor = Color.Black
        view.Appearance.FocusedRow.ForeColor = Color.Black
        view.Appearance.SelectedRow.ForeColor = Color.Black
        view.Appearance.FocusedCell.ForeColor = Color.Black
        view.Appearance.HideSelectionRow.ForeColor = Color.Black
        Dim usingSpinEdit As Boolean = False
        For i As Integer = 0 To view.Columns.Count - 1
            Dim parentFont As Font = view.Columns.Item(i).AppearanceHeader.Font
            ' Builds the bold font from each header's current font, so size and family are kept.
            view.Columns.Item(i).AppearanceHeader.Font = New Font(parentFont, FontStyle.Bold)
            If view.Columns.Item(i).Caption = String.Empty Then
                view.Columns.Item(i).OptionsColumn.ShowCaption = False
            End If
            ' If at least one spin edit column is present then enable instant editing mode.
            If Not usingSpinEdit AndAlso view.Columns.Item(i).ColumnEdit IsNot Nothing AndAlso TypeOf view.Columns.Item(i).ColumnEdit Is RepositoryItemBaseSpinEdit Then
                usingSpinEdit = True
            End If
        Next
        If usingSpinEdit Then
            ' Spin Edit controls don't show down arrow button (used to activate editor), so we have to enable instant editing mode.
            view.OptionsBehavior.EditorShowMode = EditorShowMode.MouseUp
        End If
    End Sub

    ''' <summary>
    ''' Used to keep track of focus while tabbing and to update the datarow on escape press. 
    ''' </summary>
    Private Shared Sub GenericProcessKeyHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Keys that an earlier handler already consumed are left alone.
        If Not e.Handled Then
            Try
                Select Case e.KeyCode
                    Case Keys.Tab
                        ProcessGridTabKey(sender, e)
                    Case Keys.Escape
                        ProcessGridEscapeKey(sender, e)
                End Select
            Catch ex As Exception
                ' Errors are swallowed, and the key falls through to the grid's default handling.
                e.Handled = False
            End Try
        End If
    End Sub


    Private Shared Sub GenericGridHandleDestroyed(sender As Object, e As EventArgs)
        Dim grid As GridControl = DirectCast(sender, GridControl)
        ' If the grid no longer has a top-level control, the cache entry is left in place.
        If grid.TopLevelControl IsNot Nothing Then
            Dim key As String = grid.TopLevelControl.Name
            SyncLock _gridHookCache
                If _gridHookCache.ContainsKey(key) Then
                    _gridHookCache.Remove(key)
                End If
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Tab leaves the grid when the view uses cell focus. With row focus it leaves on the last
    ''' focusable column, either on the last data row or on an empty new-item row. Otherwise the
    ''' grid handles Tab itself.
    ''' </summary>
    Private Shared Sub ProcessGridTabKey(sender As Object, e As KeyEventArgs)
        Dim exitGrid As Boolean = False
        Dim grid As GridControl = CType(sender, GridControl)
        Dim view As GridView = CType(grid.FocusedView, GridView)

        Dim focusedRow As Object = view.GetFocusedRow()
        Dim focusedBasicTELSAVIAItem As BasicTELSAVIAItem = Nothing ' can be a standard TELSAVIA item
        If focusedRow IsNot Nothing Then
            focusedBasicTELSAVIAItem = TryCast(focusedRow, BasicTELSAVIAItem) ' can be a standard TELSAVIA item
        End If
        Dim visibleColumn As GridColumn = Nothing
        ' Scans from the right to find the last visible column that can take focus.
        For i As Integer = view.VisibleColumns.Count - 1 To 0 Step -1
            If view.VisibleColumns(i).OptionsColumn.AllowFocus Then
                visibleColumn = view.VisibleColumns(i)
                Exit For
            End If
        Next
        If view.FocusRectStyle = DrawFocusRectStyle.CellFocus Then
            exitGrid = True
        ElseIf view.FocusRectStyle = DrawFocusRectStyle.RowFocus AndAlso visibleColumn IsNot Nothing AndAlso view.FocusedColumn.VisibleIndex = visibleColumn.VisibleIndex Then
            If view.FocusedRowHandle = GridControl.NewItemRowHandle Then
                If focusedBasicTELSAVIAItem Is Nothing Then
                    exitGrid = True
                End If
            ElseIf view.FocusedRowHandle = view.RowCount - 1 Then
                exitGrid = True
            End If
        End If

        e.Handled = False
        If exitGrid Then
            ' Resets to the first focusable column, so returning to the grid starts at the left.
            If view.FocusRectStyle = DrawFocusRectStyle.RowFocus Then
                For Each lastVisibleColumn As GridColumn In view.VisibleColumns
                    If lastVisibleColumn.OptionsColumn.AllowFocus Then
                        view.FocusedColumn = lastVisibleColumn
                        Exit For
                    End If
                Next
            End If
            ' Gives the save button a chance to enable before focus moves away.
            InvokeDirtyChecker(grid.TopLevelControl.Name)
            ' Moves forward to the next tab-stop control, including nested ones, and wraps at the
            ' end.
            grid.TopLevelControl.SelectNextControl(grid, True, True, True, True)
            e.Handled = True
        End If
    End Sub

    Private Shared Sub ProcessGridEscapeKey(sender As Object, e As KeyEventArgs)
        Dim grid As GridControl = CType(sender, GridControl)
        Dim view As GridView = CType(grid.FocusedView, GridView)

        ' Escape on the new-item row discards the pending row and moves focus back to an existing
        ' row.
        If view.FocusedRowHandle = GridControl.NewItemRowHandle Then
            view.CancelUpdateCurrentRow()
            Select Case view.OptionsView.NewItemRowPosition
                Case NewItemRowPosition.Top
                    If view.RowCount > 0 Then
                        view.FocusedRowHandle = 0
                    End If
                Case NewItemRowPosition.Bottom
                    ' With no rows, focus stays on the new-item row.
                    If view.RowCount > 0 Then
                        view.FocusedRowHandle = view.RowCount - 1
                    Else
                        view.FocusedRowHandle = GridControl.NewItemRowHandle
                    End If
                Case Else

            End Select
            ' Only the new-item case consumes Escape. On other rows the grid's own Escape handling
            ' still runs.
            e.Handled = True
        ElseIf Not view.IsEditing Then ' Invoke dirty checker to enable save button
            InvokeDirtyChecker(grid.TopLevelControl.Name)
        End If
    End Sub

    Private Shared Sub InvokeDirtyChecker(hookName As String)
        ' The form must have a non-empty Name to look up its hook.
        If String.IsNullOrEmpty(hookName) Then Throw New ArgumentNullException("hookName")

        If _gridHookCache.ContainsKey(hookName) Then
            Dim hook As GridHelperHook = _gridHookCache.Item(hookName)
            If hook.SaveButtonDirtyEnablerDelegate IsNot Nothing Then hook.SaveButtonDirtyEnablerDelegate.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' If a view is not grabbing the focus after initial load, call this method. 
    ''' </summary>
    Public Shared Sub FocusCell(gridView As GridView, rowHandle As Integer, column As GridColumn, activateEditor As Boolean)
        If gridView Is Nothing Then Throw New ArgumentNullException("gridview")

        gridView.Focus()

        gridView.FocusedRowHandle = rowHandle
        gridView.FocusedColumn = column

        gridView.MakeRowVisible(rowHandle, True)

        ' The editor opens only when the view has rows.
        If gridView.RowCount > 0 Then
            If activateEditor Then
                gridView.ShowEditor()
                ' A read-only column opens no editor.
                If gridView.ActiveEditor IsNot Nothing Then gridView.ActiveEditor.Select()
            End If
        End If
    End Sub


    ''' <summary>
    ''' A helper method to highlight an XtraGridView's active row with a highlight background color.
    ''' </summary>
    ''' <param name="gridView"></param>
    Public Shared Sub HighlightFocusedRow(gridView As GridView)
        If gridView Is Nothing Then Throw New ArgumentNullException("gridView")
        ' Batching the changes means the four colours apply together, followed by a single
        ' refresh.
        gridView.Appearance.BeginUpdate()

        Try
            ' All four states use the same colour, so the highlight stays when the grid loses
            ' focus.
            gridView.Appearance.FocusedRow.BackColor = Color.FromArgb(163, 218, 255)
            gridView.Appearance.HideSelectionRow.BackColor = Color.FromArgb(163, 218, 255)
            gridView.Appearance.FocusedCell.BackColor = Color.FromArgb(163, 218, 255)
            gridView.Appearance.SelectedRow.BackColor = Color.FromArgb(163, 218, 255)
            gridView.RefreshRow(gridView.FocusedRowHandle)
        Finally
            gridView.Appearance.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' A helper method to return an XtraGridView's active row to a standard non-highlighted state.
    ''' </summary>
    ''' <param name="gridView"></param>
    Public Shared Sub UnhighlightFocusedRow(gridView As GridView)
        If gridView Is Nothing Then Throw New ArgumentNullException("gridView")
        ' Restores the white and black colours that SetupGridView applies, and also resets
        ' SelectedRow.
        gridView.BeginUpdate()
        Try
            gridView.Appearance.FocusedRow.BackColor = Color.White
            gridView.Appearance.FocusedRow.ForeColor = Color.Black
            gridView.Appearance.HideSelectionRow.BackColor = Color.White
            gridView.Appearance.HideSelectionRow.ForeColor = Color.Black
            gridView.Appearance.FocusedCell.BackColor = Color.White
            gridView.Appearance.FocusedCell.ForeColor = Color.Black
            gridView.Appearance.SelectedRow.BackColor = Color.White
            gridView.Appearance.SelectedRow.ForeColor = Color.Black
            gridView.RefreshRow(gridView.FocusedRowHandle)
        Finally
            gridView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' This method shows validation errors and enables save button(s). If focus is removed then returns focus to the appropriate editor. 
    ''' </summary>
    ''' <param name="view">The GridView to show/fix errors for.</param>
    ''' <returns>DialogResult from the <see cref="XtraMessageBox"/></returns>
    Public Shared Function ShowValidationErrorAndEditor(view As GridView) As DialogResult
        If (view Is Nothing) Then Throw New ArgumentNullException("view")
        Dim currentFocusedRowHandle As Integer = view.FocusedRowHandle
        Dim currentFocusedColumn As GridColumn = view.FocusedColumn
        Dim columnError As String = view.GetColumnError(currentFocusedColumn)
        ' No error on the focused column: focus moves to the first or last data row, or to the
        ' new-item row when none exists. No message is shown.
        If columnError = String.Empty Then
            If view.OptionsView.NewItemRowPosition = NewItemRowPosition.Top Then
                If view.RowCount > 0 Then
                    view.FocusedRowHandle = 0
                Else
                    view.FocusedRowHandle = GridControl.NewItemRowHandle
                End If
            Else
                If view.RowCount > 0 Then
                    view.FocusedRowHandle = view.RowCount - 1
                Else
                    view.FocusedRowHandle = GridControl.NewItemRowHandle
                End If
            End If
            Return DialogResult.None
        End If

        ' Yes keeps the row for correction. No discards the pending changes.
        Dim result As DialogResult = XtraMessageBox.Show(columnError + " Do you want to correct the record?", "Validation Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        If result = DialogResult.No Then
            view.CancelUpdateCurrentRow()
            ' After a new row is discarded, focus moves to the first data row when the new-item
            ' row sits on top.
            If currentFocusedRowHandle = GridControl.NewItemRowHandle AndAlso view.RowCount > 0 Then
                If view.OptionsView.NewItemRowPosition = NewItemRowPosition.Top Then
                    view.FocusedRowHandle = 0
                End If
                view.SelectCell(0, currentFocusedColumn)
            End If
            view.Focus()
            ' Rechecks unsaved changes after the discard so the save button reflects the state.
            InvokeDirtyChecker(view.GridControl.TopLevelControl.Name)
        Else
            view.ShowEditor()
            Dim activeEditor As BaseEdit = view.ActiveEditor
            If activeEditor IsNot Nothing Then
                activeEditor.Select()
                ' SECOND CLICK REQUIRED FOR EditControl with Popup Window (LookUpEdit, DateEdit, etc.)
                If TypeOf activeEditor Is PopupBaseEdit Then
                    CType(activeEditor, PopupBaseEdit).ShowPopup()
                End If
            End If
        End If
        Return result
    End Function
#End Region


End Class
