Imports TELSAVIA.Utils

''' <summary>
''' Asks for the support password before logging is turned on. OK is returned only for the
''' password that Constants.KEY holds; Cancel returns Cancel.
''' </summary>
Public NotInheritable Class FrmPassword

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        If TxtPassword.Text = Constants.KEY Then
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show(Me, "The password is not correct.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtPassword.Clear()
            TxtPassword.Select()
        End If
    End Sub
End Class
