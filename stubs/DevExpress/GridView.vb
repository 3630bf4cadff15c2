' Stand-in for the DevExpress GridView: focus, editing, validation and appearance of the rows,
' done on the GridControl's DataGridView.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Namespace XtraGrid.Views.Grid
    Public Enum NewItemRowPosition
        None
        Top
        Bottom
    End Enum

    Public Enum DrawFocusRectStyle
        None
        CellFocus
        RowFocus
    End Enum

    Public Enum ScrollStyleFlags
        None
        LiveVertScroll
        LiveHorzScroll
    End Enum

    ''' <summary>
    ''' The Options classes here only hold values and do not change the grid, unlike DevExpress. The
    ''' one exception is OptionsCustomization.AllowSort, which gates sorting by header click.
    ''' </summary>
    Public Class OptionsBehavior
        Public Property AutoSelectAllInEditor As Boolean = True
        Public Property CacheValuesOnRowUpdating As CacheRowValuesMode
        Public Property EditorShowMode As EditorShowMode
    End Class

    Public Class OptionsCustomization
        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AllowGroup As Boolean = True
        Public Property AllowSort As Boolean = True
        Public Property AllowColumnResizing As Boolean = True
    End Class

    Public Class OptionsDetail
        Public Property AllowExpandEmptyDetails As Boolean
        Public Property AllowOnlyOneMasterRowExpanded As Boolean
        Public Property ShowDetailTabs As Boolean = True
    End Class

    Public Class OptionsFilter
        Public Property AllowFilterEditor As Boolean = True
    End Class

    Public Class OptionsMenu
        Public Property EnableColumnMenu As Boolean = True
        Public Property EnableFooterMenu As Boolean = True
        Public Property EnableGroupPanelMenu As Boolean = True
    End Class

    Public Class OptionsNavigation
        Public Property EnterMoveNextColumn As Boolean
    End Class

    Public Class OptionsPrint
        Public Property ExpandAllDetails As Boolean
        Public Property PrintDetails As Boolean
    End Class

    ''' <summary>
    ''' ShowIndicator shows the row headers; NewItemRowPosition other than None gives the grid its
    ''' new-item row.
    ''' </summary>
    Public Class GridOptionsView
        Private ReadOnly _view As GridView
        Private _showIndicator As Boolean = True
        Private _newItemRowPosition As NewItemRowPosition

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        ''' <summary>
        ''' RowAutoHeight, ShowFilterPanelMode and ShowGroupPanel have no effect in this stub,
        ''' unlike DevExpress; only ShowIndicator and NewItemRowPosition reach the DataGridView.
        ''' </summary>
        Public Property RowAutoHeight As Boolean
        Public Property ShowFilterPanelMode As ShowFilterPanelMode
        Public Property ShowGroupPanel As Boolean = True

        Public Property ShowIndicator As Boolean
            Get
                Return _showIndicator
            End Get
            Set(value As Boolean)
                _showIndicator = value
                _view.ApplyOptions()
            End Set
        End Property

        Public Property NewItemRowPosition As NewItemRowPosition
            Get
                Return _newItemRowPosition
            End Get
            Set(value As NewItemRowPosition)
                _newItemRowPosition = value
                _view.ApplyOptions()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Row shows on every row, FocusedRow on the focused (selected) row; EndUpdate applies them.
    ''' </summary>
    Public Class ViewAppearances
        Private ReadOnly _view As GridView

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        Public ReadOnly Property Row As New AppearanceObject
        Public ReadOnly Property FocusedRow As New AppearanceObject
        ''' <summary>
        ''' FocusedCell, SelectedRow and HideSelectionRow are never applied in this stub, and only
        ''' the BackColor and ForeColor of Row and FocusedRow are. DevExpress paints with all of
        ''' them.
        ''' </summary>
        Public ReadOnly Property FocusedCell As New AppearanceObject
        Public ReadOnly Property SelectedRow As New AppearanceObject
        Public ReadOnly Property HideSelectionRow As New AppearanceObject

        Public Sub BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            _view.ApplyAppearance()
        End Sub
    End Class

    ''' <summary>
    ''' Shows the list's items as rows of an unbound DataGridView, each row's Tag its item, and
    ''' writes what is typed back to the item. The new-item row is an empty last row: typing in it
    ''' adds an item to the list (AddNew), which stays new until its row is committed.
    ''' </summary>
    Public Class GridView
        Inherits BaseView

        Private _grid As GridControl
        Private _list As IList
        Private _properties As PropertyDescriptorCollection
        Private _syncing As Boolean
        Private _newItem As Object
        Private _lastRowIndex As Integer = -1
        Private _lastRowHandle As Integer = Integer.MinValue
        Private _inValidation As Boolean
        Private _validatingIndex As Integer = -1
        Private _heldIndex As Integer = -1
        Private _pendingColumn As GridColumn
        Private _activeEdit As RepositoryItemTextEdit
        Private _editorText As String
        Private _settingText As Boolean
        Private _cachedRow As Object
        Private ReadOnly _cachedValues As New Dictionary(Of PropertyDescriptor, Object)

        Public Event FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs)
        Public Event ValidateRow(sender As Object, e As ValidateRowEventArgs)
        Public Event InvalidRowException(sender As Object, e As InvalidRowExceptionEventArgs)

        Public Sub New()
            OptionsView = New GridOptionsView(Me)
            Appearance = New ViewAppearances(Me)
        End Sub

        Public ReadOnly Property Columns As New GridColumnCollection
        Public ReadOnly Property OptionsView As GridOptionsView
        Public ReadOnly Property Appearance As ViewAppearances
        Public ReadOnly Property OptionsBehavior As New OptionsBehavior
        Public ReadOnly Property OptionsCustomization As New OptionsCustomization
        Public ReadOnly Property OptionsDetail As New OptionsDetail
        Public ReadOnly Property OptionsFilter As New OptionsFilter
        Public ReadOnly Property OptionsMenu As New OptionsMenu
        Public ReadOnly Property OptionsNavigation As New OptionsNavigation
        Public ReadOnly Property OptionsPrint As New OptionsPrint
        ''' <summary>
        ''' FocusRectStyle, ShowButtonMode, ScrollStyle and VertScrollVisibility are not read by
        ''' this stub, unlike DevExpress. RowHeight takes effect only at the next Bind.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Public Property RowHeight As Integer = -1
        Public Property ShowButtonMode As ShowButtonModeEnum
        Public Property ScrollStyle As ScrollStyleFlags
        Public Property VertScrollVisibility As ScrollVisibility

        Public Overrides Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(value As GridControl)
                If _grid Is value Then Return
                _grid = value
                Dim dgv = value.Grid
                AddHandler dgv.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
                AddHandler dgv.CellValueChanged, AddressOf Grid_CellValueChanged
                AddHandler dgv.CurrentCellDirtyStateChanged, AddressOf Grid_CurrentCellDirtyStateChanged
                AddHandler dgv.CellBeginEdit, AddressOf Grid_CellBeginEdit
                AddHandler dgv.EditingControlShowing, AddressOf Grid_EditingControlShowing
                AddHandler dgv.ColumnHeaderMouseClick, AddressOf Grid_ColumnHeaderMouseClick
                AddHandler dgv.Disposed, Sub(sender, e) Unbind()
            End Set
        End Property

        ''' <summary>
        ''' Lets go of the list, on a rebind and when the grid is disposed: the list outlives the
        ''' form that showed it.
        ''' </summary>
        Private Sub Unbind()
            If TypeOf _list Is IBindingList Then RemoveHandler CType(_list, IBindingList).ListChanged, AddressOf List_ListChanged
            _list = Nothing
        End Sub

        Private ReadOnly Property Grid As DataGridView
            Get
                Return _grid.Grid
            End Get
        End Property

        ''' <summary>
        ''' The columns with Visible set, in VisibleIndex order.
        ''' </summary>
        Public ReadOnly Property VisibleColumns As List(Of GridColumn)
            Get
                Return Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
            End Get
        End Property

        Friend Sub Bind(dataSource As Object)
            Unbind()
            _list = TryCast(dataSource, IList)
            _properties = ListBindingHelper.GetListItemProperties(dataSource)
            Grid.Columns.Clear()
            If RowHeight > 0 Then Grid.RowTemplate.Height = RowHeight
            ' Columns are built only here, so a column added, hidden or reordered after DataSource
            ' is set is not shown until the next bind. DevExpress updates its columns at once.
            For Each column In VisibleColumns
                Dim prop = _properties.Find(column.FieldName, False)
                Dim shown As DataGridViewColumn
                If prop IsNot Nothing AndAlso prop.PropertyType Is GetType(Boolean) Then
                    shown = New DataGridViewCheckBoxColumn()
                Else
                    shown = New DataGridViewTextBoxColumn()
                End If
                shown.Name = column.Name
                shown.HeaderText = If(column.OptionsColumn.ShowCaption, column.Caption, String.Empty)
                shown.Width = column.Width
                shown.MinimumWidth = Math.Max(2, column.MinWidth)
                shown.ReadOnly = column.OptionsColumn.ReadOnly OrElse prop Is Nothing OrElse prop.IsReadOnly
                shown.SortMode = DataGridViewColumnSortMode.Programmatic
                shown.HeaderCell.Style.Font = column.AppearanceHeader.Font
                shown.HeaderCell.Style.Alignment = Alignment(column.AppearanceHeader)
                shown.DefaultCellStyle.Alignment = Alignment(column.AppearanceCell)
                shown.Tag = column
                Grid.Columns.Add(shown)
            Next
            If TypeOf _list Is IBindingList Then AddHandler CType(_list, IBindingList).ListChanged, AddressOf List_ListChanged
            Fill()
            ApplyOptions()
            ApplyAppearance()
        End Sub

        Private Shared Function Alignment(appearance As AppearanceObject) As DataGridViewContentAlignment
            If appearance.Options.UseTextOptions Then
                Select Case appearance.TextOptions.HAlignment
                    Case HorzAlignment.Far
                        Return DataGridViewContentAlignment.MiddleRight
                    Case HorzAlignment.Center
                        Return DataGridViewContentAlignment.MiddleCenter
                End Select
            End If
            Return DataGridViewContentAlignment.MiddleLeft
        End Function

        ''' <summary>
        ''' Builds a row for each item of the list, and the new-item row where the options ask
        ''' for one; the focus stays on the same item where it can.
        ''' </summary>
        Private Sub Fill()
            Dim focused = GetFocusedRow()
            Dim column = Grid.CurrentCell?.ColumnIndex
            _syncing = True
            Try
                Grid.Rows.Clear()
                If _list IsNot Nothing Then
                    For Each item In _list
                        Grid.Rows(Grid.Rows.Add()).Tag = item
                        ShowItem(Grid.Rows.Count - 1)
                    Next
                End If
                If _newItem IsNot Nothing AndAlso (_list Is Nothing OrElse Not _list.Contains(_newItem)) Then _newItem = Nothing
                ' Top still places the new-item row after the last item in this stub, whereas
                ' DevExpress shows it above the first row.
                If OptionsView.NewItemRowPosition <> NewItemRowPosition.None Then Grid.Rows.Add()
                _lastRowIndex = -1
                Dim index = If(focused Is Nothing, -1, IndexOf(focused))
                If index >= 0 AndAlso column.HasValue Then Grid.CurrentCell = Grid.Rows(index).Cells(column.Value)
                _lastRowIndex = If(Grid.CurrentCell?.RowIndex, -1)
            Finally
                _syncing = False
            End Try
        End Sub

        Private Sub ShowItem(index As Integer)
            Dim item = Grid.Rows(index).Tag
            _syncing = True
            Try
                For Each shown As DataGridViewColumn In Grid.Columns
                    Dim prop = _properties.Find(CType(shown.Tag, GridColumn).FieldName, False)
                    If prop IsNot Nothing Then Grid.Rows(index).Cells(shown.Index).Value = prop.GetValue(item)
                Next
            Finally
                _syncing = False
            End Try
        End Sub

        Private Function IndexOf(item As Object) As Integer
            For Each row As DataGridViewRow In Grid.Rows
                If row.Tag Is item Then Return row.Index
            Next
            Return -1
        End Function

        Private Sub List_ListChanged(sender As Object, e As ListChangedEventArgs)
            If _syncing Then Return
            Dim index = If(e.ListChangedType = ListChangedType.ItemChanged, IndexOf(_list(e.NewIndex)), -1)
            If index >= 0 Then ShowItem(index) Else Fill()
        End Sub

        Friend Sub ApplyOptions()
            If _grid Is Nothing Then Return
            Grid.RowHeadersVisible = OptionsView.ShowIndicator
            Dim hasNewItemRow = Grid.Rows.Count > 0 AndAlso Grid.Rows(Grid.Rows.Count - 1).Tag Is Nothing
            If hasNewItemRow <> (OptionsView.NewItemRowPosition <> NewItemRowPosition.None) Then Fill()
        End Sub

        Friend Sub ApplyAppearance()
            If _grid Is Nothing Then Return
            With Grid.DefaultCellStyle
                If Not Appearance.Row.BackColor.IsEmpty Then .BackColor = Appearance.Row.BackColor
                If Not Appearance.Row.ForeColor.IsEmpty Then .ForeColor = Appearance.Row.ForeColor
                If Not Appearance.FocusedRow.BackColor.IsEmpty Then .SelectionBackColor = Appearance.FocusedRow.BackColor
                If Not Appearance.FocusedRow.ForeColor.IsEmpty Then .SelectionForeColor = Appearance.FocusedRow.ForeColor
            End With
            Grid.Invalidate()
        End Sub

        ''' <summary>
        ''' This only suspends the DataGridView's layout, which does not stop it repainting, whereas
        ''' DevExpress holds off repaints until EndUpdate.
        ''' </summary>
        Public Sub BeginUpdate()
            Grid.SuspendLayout()
        End Sub

        Public Sub EndUpdate()
            Grid.ResumeLayout()
            ApplyAppearance()
        End Sub

        ''' <summary>
        ''' The focused row: the one being validated, or one that failed validation and gets the
        ''' focus back, else the grid's current row.
        ''' </summary>
        Private ReadOnly Property CurrentIndex As Integer
            Get
                If _inValidation Then Return _validatingIndex
                If _heldIndex >= 0 Then Return _heldIndex
                Return If(Grid.CurrentCell?.RowIndex, -1)
            End Get
        End Property

        Private Function RowIndex(rowHandle As Integer) As Integer
            If rowHandle <> GridControl.NewItemRowHandle Then Return rowHandle
            Dim last = Grid.Rows.Count - 1
            Return If(last >= 0 AndAlso Grid.Rows(last).Tag Is Nothing, last, -1)
        End Function

        Private Function ShownColumn(column As GridColumn) As DataGridViewColumn
            Return Grid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.Tag Is column)
        End Function

        Public ReadOnly Property DataRowCount As Integer
            Get
                Return Grid.Rows.Cast(Of DataGridViewRow).Count(Function(r) r.Tag IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return DataRowCount
            End Get
        End Property

        Public Property FocusedRowHandle As Integer
            Get
                Dim index = CurrentIndex
                If index < 0 OrElse index >= Grid.Rows.Count Then Return Integer.MinValue
                Return If(Grid.Rows(index).Tag Is Nothing, GridControl.NewItemRowHandle, index)
            End Get
            Set(value As Integer)
                SetFocus(value, FocusedColumn)
            End Set
        End Property

        Public Property FocusedColumn As GridColumn
            Get
                If _pendingColumn IsNot Nothing Then Return _pendingColumn
                Return If(Grid.CurrentCell Is Nothing, Nothing, CType(Grid.CurrentCell.OwningColumn.Tag, GridColumn))
            End Get
            Set(value As GridColumn)
                SetFocus(FocusedRowHandle, value)
            End Set
        End Property

        ''' <summary>
        ''' The grid's current cell is not moved while a row is validated; the move is made once
        ''' the validation has returned.
        ''' </summary>
        Private Sub SetFocus(rowHandle As Integer, column As GridColumn)
            If _inValidation OrElse _heldIndex >= 0 Then
                _pendingColumn = column
                If _heldIndex < 0 Then _heldIndex = RowIndex(rowHandle)
                Grid.BeginInvoke(New MethodInvoker(AddressOf ApplyHeldFocus))
                Return
            End If
            Dim index = RowIndex(rowHandle)
            If index < 0 OrElse index >= Grid.Rows.Count Then Return
            Dim shown = If(ShownColumn(column), If(Grid.CurrentCell?.OwningColumn, Grid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault()))
            If shown IsNot Nothing Then Grid.CurrentCell = Grid.Rows(index).Cells(shown.Index)
        End Sub

        ''' <summary>
        ''' Moves the grid to the row that holds the focus (one that failed validation) and the
        ''' column asked for meanwhile.
        ''' </summary>
        Private Sub ApplyHeldFocus()
            If _inValidation OrElse _heldIndex < 0 Then Return
            Dim index = _heldIndex
            Dim column = _pendingColumn
            _heldIndex = -1
            _pendingColumn = Nothing
            If index >= Grid.Rows.Count Then Return
            _syncing = True
            Try
                Dim shown = If(ShownColumn(column), If(Grid.CurrentCell?.OwningColumn, Grid.Columns(0)))
                Grid.CurrentCell = Grid.Rows(index).Cells(shown.Index)
                _lastRowIndex = index
            Finally
                _syncing = False
            End Try
        End Sub

        Public Sub SelectCell(rowHandle As Integer, column As GridColumn)
            SetFocus(rowHandle, column)
        End Sub

        Public Function GetRow(rowHandle As Integer) As Object
            Dim index = RowIndex(rowHandle)
            Return If(index < 0 OrElse index >= Grid.Rows.Count, Nothing, Grid.Rows(index).Tag)
        End Function

        Public Function GetFocusedRow() As Object
            Dim index = CurrentIndex
            Return If(index < 0 OrElse index >= Grid.Rows.Count, Nothing, Grid.Rows(index).Tag)
        End Function

        ''' <summary>
        ''' The invalidate argument is ignored in this stub, while DevExpress repaints the row when
        ''' it is True.
        ''' </summary>
        Public Sub MakeRowVisible(rowHandle As Integer, invalidate As Boolean)
            Dim index = RowIndex(rowHandle)
            If index >= 0 AndAlso index < Grid.Rows.Count AndAlso Not Grid.Rows(index).Displayed Then
                Grid.FirstDisplayedScrollingRowIndex = index
            End If
        End Sub

        Public Sub RefreshRow(rowHandle As Integer)
            ApplyAppearance()
            Dim index = RowIndex(rowHandle)
            If index >= 0 AndAlso index < Grid.Rows.Count Then Grid.InvalidateRow(index)
        End Sub

        Public Sub Focus()
            Grid.Focus()
        End Sub

        Public ReadOnly Property IsEditing As Boolean
            Get
                Return Grid.IsCurrentCellInEditMode
            End Get
        End Property

        Public Sub ShowEditor()
            ApplyHeldFocus()
            Grid.BeginEdit(True)
        End Sub

        ''' <summary>
        ''' Each read wraps the editing control in a new object, so two reads are not the same
        ''' instance. DevExpress returns its one in-place editor.
        ''' </summary>
        Public ReadOnly Property ActiveEditor As BaseEdit
            Get
                Dim editor = Grid.EditingControl
                If editor Is Nothing Then Return Nothing
                If TypeOf editor Is ComboBox Then Return New PopupBaseEdit(CType(editor, ComboBox))
                Return New BaseEdit(editor)
            End Get
        End Property

        ''' <summary>
        ''' Commits the cell being edited to the row's item.
        ''' </summary>
        Public Sub PostEditor()
            If Grid.IsCurrentCellInEditMode Then Grid.EndEdit()
        End Sub

        ''' <summary>
        ''' Validates the focused row and, when it is valid, commits it; returns whether it was valid.
        ''' </summary>
        Public Function UpdateCurrentRow() As Boolean
            PostEditor()
            If Not IsRowValid(CurrentIndex) Then Return False
            CommitRow(CurrentIndex)
            Return True
        End Function

        ''' <summary>
        ''' Drops the focused row's edits: an item that the new-item row added leaves the list,
        ''' another gets back the values it had when its editing began.
        ''' </summary>
        Public Sub CancelUpdateCurrentRow()
            Grid.CancelEdit()
            Dim item = GetFocusedRow()
            If item IsNot Nothing AndAlso item Is _newItem Then
                _newItem = Nothing
                _list.Remove(item)
            ElseIf item IsNot Nothing AndAlso item Is _cachedRow Then
                For Each cached In _cachedValues
                    cached.Key.SetValue(item, cached.Value)
                Next
            End If
            _cachedRow = Nothing
        End Sub

        Private Sub CommitRow(index As Integer)
            If index >= 0 AndAlso index < Grid.Rows.Count AndAlso Grid.Rows(index).Tag Is _newItem Then _newItem = Nothing
            _cachedRow = Nothing
        End Sub

        Public Sub SetColumnError(column As GridColumn, errorText As String)
            Dim index = CurrentIndex
            If index < 0 OrElse index >= Grid.Rows.Count Then Return
            Dim shown = ShownColumn(column)
            If shown Is Nothing Then
                Grid.Rows(index).ErrorText = errorText
            Else
                Grid.Rows(index).Cells(shown.Index).ErrorText = errorText
            End If
        End Sub

        Public Function GetColumnError(column As GridColumn) As String
            Dim index = CurrentIndex
            If index < 0 OrElse index >= Grid.Rows.Count Then Return String.Empty
            Dim shown = ShownColumn(column)
            Return If(shown Is Nothing, Grid.Rows(index).ErrorText, Grid.Rows(index).Cells(shown.Index).ErrorText)
        End Function

        ''' <summary>
        ''' Raises ValidateRow for a row that holds an item, with that row focused; an invalid row
        ''' then raises InvalidRowException, whose DisplayError mode shows the error text.
        ''' </summary>
        Private Function IsRowValid(index As Integer) As Boolean
            If index < 0 OrElse index >= Grid.Rows.Count OrElse Grid.Rows(index).Tag Is Nothing Then Return True
            Dim row = Grid.Rows(index)
            row.ErrorText = String.Empty
            For Each cell As DataGridViewCell In row.Cells
                cell.ErrorText = String.Empty
            Next
            Dim args As New ValidateRowEventArgs(index, row.Tag)
            _validatingIndex = index
            _inValidation = True
            Try
                RaiseEvent ValidateRow(Me, args)
            Finally
                _inValidation = False
            End Try
            If args.Valid Then Return True
            Dim invalid As New InvalidRowExceptionEventArgs(args.ErrorText, row.Tag)
            RaiseEvent InvalidRowException(Me, invalid)
            If invalid.ExceptionMode = ExceptionMode.DisplayError Then
                MessageBox.Show(invalid.ErrorText, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Leaving a row validates it: an invalid row keeps the focus, a valid one is committed.
        ''' </summary>
        Private Sub Grid_CurrentCellChanged(sender As Object, e As EventArgs)
            If _syncing Then Return
            Dim index = If(Grid.CurrentCell?.RowIndex, -1)
            If index <> _lastRowIndex AndAlso _lastRowIndex >= 0 AndAlso index >= 0 Then
                Dim left = _lastRowIndex
                If Not IsRowValid(left) Then
                    _heldIndex = left
                    Grid.BeginInvoke(New MethodInvoker(AddressOf ApplyHeldFocus))
                    Return
                End If
                CommitRow(left)
            End If
            _lastRowIndex = index
            Dim handle = FocusedRowHandle
            If handle <> _lastRowHandle Then
                Dim previous = _lastRowHandle
                _lastRowHandle = handle
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(previous, handle))
            End If
        End Sub

        ''' <summary>
        ''' Writes a committed cell value to the row's item; in the new-item row the first value
        ''' adds the item to the list.
        ''' </summary>
        Private Sub Grid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If _syncing OrElse e.RowIndex < 0 Then Return
            Dim row = Grid.Rows(e.RowIndex)
            Dim prop = _properties.Find(CType(Grid.Columns(e.ColumnIndex).Tag, GridColumn).FieldName, False)
            Dim value = row.Cells(e.ColumnIndex).Value
            If prop Is Nothing Then Return
            If row.Tag Is Nothing Then
                If value Is Nothing OrElse value.ToString() = String.Empty Then Return
                _syncing = True
                Try
                    Dim bindingList = CType(_list, IBindingList)
                    row.Tag = bindingList.AddNew()
                    TryCast(_list, ICancelAddNew)?.EndNew(_list.Count - 1)
                    _newItem = row.Tag
                    If OptionsView.NewItemRowPosition <> NewItemRowPosition.None Then Grid.Rows.Add()
                Finally
                    _syncing = False
                End Try
            End If
            If value Is Nothing OrElse IsDBNull(value) Then
                value = If(prop.PropertyType Is GetType(String), String.Empty, Activator.CreateInstance(prop.PropertyType))
            End If
            prop.SetValue(row.Tag, Convert.ChangeType(value, prop.PropertyType))
        End Sub

        Private Sub Grid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
            If TypeOf Grid.CurrentCell Is DataGridViewCheckBoxCell Then Grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ''' <summary>
        ''' Keeps the row's values as its editing begins, for CancelUpdateCurrentRow.
        ''' </summary>
        Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim item = Grid.Rows(e.RowIndex).Tag
            If item Is Nothing OrElse item Is _cachedRow Then Return
            _cachedRow = item
            _cachedValues.Clear()
            For Each prop As PropertyDescriptor In _properties
                If Not prop.IsReadOnly Then _cachedValues(prop) = prop.GetValue(item)
            Next
        End Sub

        Private Sub Grid_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            Dim box = TryCast(e.Control, TextBox)
            If box Is Nothing Then Return
            RemoveHandler box.TextChanged, AddressOf Editor_TextChanged
            Dim column = CType(Grid.CurrentCell.OwningColumn.Tag, GridColumn)
            _activeEdit = TryCast(column.ColumnEdit, RepositoryItemTextEdit)
            If _activeEdit Is Nothing Then Return
            box.MaxLength = If(_activeEdit.MaxLength > 0, _activeEdit.MaxLength, 32767)
            _editorText = box.Text
            AddHandler box.TextChanged, AddressOf Editor_TextChanged
        End Sub

        ''' <summary>
        ''' Raises EditValueChanging as the cell's text changes; Cancel puts the previous text back
        ''' and a changed NewValue replaces the typed text.
        ''' </summary>
        Private Sub Editor_TextChanged(sender As Object, e As EventArgs)
            If _settingText Then Return
            Dim box = CType(sender, TextBox)
            Dim args As New ChangingEventArgs(_editorText, box.Text)
            _activeEdit.RaiseEditValueChanging(args)
            Dim text = If(args.Cancel, _editorText, Convert.ToString(args.NewValue))
            If text <> box.Text Then
                Dim caret = Math.Max(0, box.SelectionStart - (box.Text.Length - text.Length))
                _settingText = True
                box.Text = text
                box.SelectionStart = Math.Min(caret, text.Length)
                _settingText = False
            End If
            _editorText = text
        End Sub

        Private Sub Grid_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            Dim bindingList = TryCast(_list, IBindingList)
            If Not OptionsCustomization.AllowSort OrElse bindingList Is Nothing OrElse Not bindingList.SupportsSorting Then Return
            Dim prop = _properties.Find(CType(Grid.Columns(e.ColumnIndex).Tag, GridColumn).FieldName, False)
            Dim direction = If(bindingList.IsSorted AndAlso bindingList.SortProperty Is prop AndAlso
                               bindingList.SortDirection = ListSortDirection.Ascending, ListSortDirection.Descending, ListSortDirection.Ascending)
            ' The list itself is sorted through ApplySort, so the bound list's order changes.
            ' DevExpress sorts only the view's rows and leaves the data source in its original
            ' order.
            bindingList.ApplySort(prop, direction)
            Grid.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = If(direction = ListSortDirection.Ascending, SortOrder.Ascending, SortOrder.Descending)
        End Sub
    End Class
End Namespace
