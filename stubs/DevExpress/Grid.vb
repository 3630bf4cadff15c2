' Stand-in for the DevExpress grid (GridControl, GridView, GridColumn): it shows the MainView's
' visible columns on a Windows Forms DataGridView, a row for each item of its list. A row handle is the
' row's index in the list; the new-item row has GridControl.NewItemRowHandle.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace XtraGrid
    Public Class GridControl
        Inherits UserControl
        Implements ISupportInitialize

        Public Const NewItemRowHandle As Integer = -2147483647
        Friend ReadOnly Grid As New GridDataView(Me)
        Private _mainView As BaseView
        Private _dataSource As Object

        ''' <summary>
        ''' Raised for each key the grid or its cell editor receives; Handled stops the grid's own
        ''' handling.
        ''' </summary>
        Public Event ProcessGridKey As KeyEventHandler

        Public Sub New()
            Grid.Dock = DockStyle.Fill
            Controls.Add(Grid)
        End Sub

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)
        Public ReadOnly Property ViewCollection As New List(Of BaseView)

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                If value IsNot Nothing Then value.GridControl = Me
            End Set
        End Property

        ''' <summary>
        ''' Always the MainView in this stub; in DevExpress, FocusedView can be a detail view.
        ''' </summary>
        Public ReadOnly Property FocusedView As BaseView
            Get
                Return _mainView
            End Get
        End Property

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                CType(_mainView, GridView).Bind(value)
            End Set
        End Property

        Friend Function OnProcessGridKey(keyData As Keys) As Boolean
            Dim e As New KeyEventArgs(keyData)
            RaiseEvent ProcessGridKey(Me, e)
            Return e.Handled
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Friend Class GridDataView
        Inherits DataGridView

        Private ReadOnly _owner As GridControl

        Public Sub New(owner As GridControl)
            _owner = owner
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            MultiSelect = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        End Sub

        ''' <summary>
        ''' A click gives the grid the keyboard, so typing then edits the clicked cell.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            Return _owner.OnProcessGridKey(keyData) OrElse MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class
End Namespace

Namespace XtraGrid.Columns
    Public Class OptionsColumn
        Public Property [ReadOnly] As Boolean
        Public Property AllowFocus As Boolean = True
        Public Property ShowCaption As Boolean = True
    End Class

    Public Class GridColumn
        Public Property Name As String
        Public Property Caption As String = String.Empty
        Public Property FieldName As String
        Public Property Visible As Boolean
        ''' <summary>
        ''' Visible and VisibleIndex are separate here: Visible alone decides whether a column is
        ''' shown, and VisibleIndex only orders the columns. In DevExpress, setting Visible also
        ''' assigns a VisibleIndex, and a VisibleIndex of -1 hides the column.
        ''' </summary>
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
        Public Property MinWidth As Integer = 20
        ''' <summary>
        ''' MaxWidth is never applied in this stub, so a shown column has no upper width limit,
        ''' unlike DevExpress.
        ''' </summary>
        Public Property MaxWidth As Integer
        Public Property ColumnEdit As RepositoryItem
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property AppearanceCell As New AppearanceObject
        Public ReadOnly Property AppearanceHeader As New AppearanceObject
    End Class

    Public Class GridColumnCollection
        Inherits ObjectModel.Collection(Of GridColumn)

        Public Sub AddRange(columns As GridColumn())
            For Each column In columns
                Add(column)
            Next
        End Sub
    End Class
End Namespace

Namespace XtraGrid.Views.Base
    Public Enum ScrollVisibility
        Never
        Always
        Auto
    End Enum

    Public Enum ShowFilterPanelMode
        [Default]
        ShowAlways
        Never
    End Enum

    Public Enum ShowButtonModeEnum
        [Default]
        ShowAlways
        ShowForFocusedCell
        ShowForFocusedRow
        ShowOnlyInEditor
    End Enum

    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Overridable Property GridControl As GridControl
        ''' <summary>
        ''' Always False in this stub; in DevExpress it is True for a detail view's clone.
        ''' </summary>
        Public ReadOnly Property IsDetailView As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle
            Me.FocusedRowHandle = focusedRowHandle
        End Sub

        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer
    End Class

    Public Class ValidateRowEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, row As Object)
            Me.RowHandle = rowHandle
            Me.Row = row
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Row As Object
        Public Property Valid As Boolean = True
        Public Property ErrorText As String = "Invalid row."
    End Class

    Public Class InvalidRowExceptionEventArgs
        Inherits EventArgs

        Public Sub New(errorText As String, row As Object)
            Me.ErrorText = errorText
            Me.Row = row
        End Sub

        Public ReadOnly Property Row As Object
        Public Property ErrorText As String
        Public Property ExceptionMode As XtraEditors.Controls.ExceptionMode = XtraEditors.Controls.ExceptionMode.DisplayError
    End Class
End Namespace
