Namespace LockScreenHelper

    ''' <summary>
    ''' Moves the program's open forms out of view while the host program is locked, and puts
    ''' each back where it was on unlock.
    ''' </summary>
    Public NotInheritable Class FormIterate
        Private ReadOnly _formName As String
        Private ReadOnly _positions As New Dictionary(Of Form, Point)

        ''' <param name="formName">The main form, activated again when the forms are restored.</param>
        Public Sub New(formName As String)
            _formName = formName
        End Sub

        ''' <summary>
        ''' Returns the largest width and height among the open forms other than the lock splash,
        ''' the size the splash needs to stand in for them.
        ''' </summary>
        Public Function RepositionOpenForms() As Size
            Dim maxSize As New Size
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                ' A lock message that comes again while locked leaves the splash in view.
                If TypeOf frm Is LockSplash Then Continue For
                maxSize.Width = Math.Max(maxSize.Width, frm.Width)
                maxSize.Height = Math.Max(maxSize.Height, frm.Height)
                If Not _positions.ContainsKey(frm) Then _positions.Add(frm, frm.Location)
                frm.Location = New Point(-32000, -32000)
            Next
            Return maxSize
        End Function

        Public Sub RestoreOpenFormPositions()
            For Each entry In _positions
                If Not entry.Key.IsDisposed Then
                    entry.Key.Location = entry.Value
                    If entry.Key.Name = _formName Then entry.Key.Activate()
                End If
            Next
            _positions.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Covers the program while the host program is locked; shown modally until unlock closes it.
    ''' </summary>
    Public NotInheritable Class LockSplash
        Inherits Form

        Public Sub New(owner As Form, size As Size)
            Me.Name = "LockSplash"
            Me.Text = owner.Text
            Me.Size = size
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.ControlBox = False
            Me.ShowInTaskbar = False
            Me.Controls.Add(New Label With {
                .Text = $"{owner.Text} is locked.",
                .Dock = DockStyle.Fill,
                .TextAlign = ContentAlignment.MiddleCenter
            })
        End Sub
    End Class

End Namespace
