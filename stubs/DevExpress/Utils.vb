' Stand-in for DevExpress: appearance, option and editor types of the grid, written from how
' TELSAVIA uses them. Options that change nothing on a DataGridView are plain properties.

Namespace Utils
    ''' <summary>
    ''' Grid appearance, option and editor types kept as plain properties and enums; the editor
    ''' classes wrap a Windows Forms control, ShowPopup drops down a ComboBox, and XtraMessageBox
    ''' forwards to MessageBox.
    ''' </summary>
    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum EditorShowMode
        [Default]
        MouseDown
        MouseUp
        Click
    End Enum

    Public Class AppearanceOptions
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    Public Class AppearanceObject
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font = Control.DefaultFont
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class

    Public Class UserLookAndFeel
        Public Property UseDefaultLookAndFeel As Boolean = True
        Public Property UseWindowsXPTheme As Boolean
    End Class
End Namespace

Namespace Data
    Public Enum CacheRowValuesMode
        CacheAll
        Disabled
    End Enum
End Namespace

Namespace XtraEditors
    ''' <summary>
    ''' The grid's active cell editor.
    ''' </summary>
    Public Class BaseEdit
        Protected ReadOnly Editor As Control

        Friend Sub New(editor As Control)
            Me.Editor = editor
        End Sub

        Public Sub [Select]()
            Editor.Select()
        End Sub
    End Class

    Public Class PopupBaseEdit
        Inherits BaseEdit

        Friend Sub New(editor As ComboBox)
            MyBase.New(editor)
        End Sub

        Public Sub ShowPopup()
            CType(Editor, ComboBox).DroppedDown = True
        End Sub
    End Class

    Public NotInheritable Class XtraMessageBox
        ''' <summary>
        ''' Shows the plain Windows Forms message box, unlike DevExpress, whose XtraMessageBox draws
        ''' its own skinned dialog.
        ''' </summary>
        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon, defaultButton)
        End Function
    End Class
End Namespace

Namespace XtraEditors.Controls
    Public Enum ExceptionMode
        DisplayError
        ThrowException
        NoAction
        Ignore
    End Enum

    Public Class ChangingEventArgs
        Inherits CancelEventArgs

        Public Sub New(oldValue As Object, newValue As Object)
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub

        Public ReadOnly Property OldValue As Object
        Public Property NewValue As Object
    End Class
End Namespace

Namespace XtraEditors.Repository
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Property AutoHeight As Boolean = True

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemBaseSpinEdit
        Inherits RepositoryItem
    End Class

    ''' <summary>
    ''' The text editor of the columns that name it as ColumnEdit: MaxLength (0 for no limit)
    ''' limits what can be typed, and EditValueChanging is raised as the cell's text changes.
    ''' </summary>
    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Public Property MaxLength As Integer

        Public Event EditValueChanging(sender As Object, e As Controls.ChangingEventArgs)

        Friend Sub RaiseEditValueChanging(e As Controls.ChangingEventArgs)
            RaiseEvent EditValueChanging(Me, e)
        End Sub
    End Class
End Namespace
