Imports TELSAVIA.Utils

''' <summary>
''' Names the keypad whose serial number was read into the settings. Save stores the name for
''' that serial number; Cancel leaves it unchanged.
''' </summary>
Public NotInheritable Class FrmFriendlyName
    Private ReadOnly _settings As TELSAVIASettings

    Public Sub New(settings As TELSAVIASettings)
        _settings = settings
        InitializeComponent()
        LblSerialNumber.Text = _settings.SerialNumber
        TxtFriendlyName.Text = _settings.FriendlyName
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            _settings.FriendlyName = TxtFriendlyName.Text.Trim()
            If _settings.SetFriendlyName() Then
                DialogResult = DialogResult.OK
            Else
                MessageBox.Show(Me, $"The friendly name could not be saved for the TELSAVIA {_settings.SerialNumber}.",
                                "Friendly Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
