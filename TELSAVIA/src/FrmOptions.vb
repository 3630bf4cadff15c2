' Options dialog that shows the stored settings, writes each control change straight back into the
' shared settings object, and saves or discards those changes when the user asks or the dialog
' closes. Load fills the controls first and only then sets _isLoaded, so the filling itself does
' not count as a user edit. A half-second timer polls the settings' dirty flag to enable the Save
' button. The dialog keeps its own serial helper: it is rebuilt when the port selection changes,
' used to read the device serial number, and its port is closed when the dialog closes.
Imports System.ComponentModel
Imports TELSAVIA.Utils

Public NotInheritable Class FrmOptions
    ''' <summary>
    ''' Declared WithEvents so that every property change on the shared settings object updates the
    ''' static digit count.
    ''' </summary>
    Private WithEvents _settings As TELSAVIASettings
    Private _isLoaded As Boolean
    Private WithEvents _dirtyTimer As Timer
    Private _comHelper As ComHelper
    ''' <summary>
    ''' Digit setting as it was at load or at the last save, used to tell whether a save needs the
    ''' log-out notice.
    ''' </summary>
    Private _originalNums As Integer

    Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
        Close()
    End Sub

    Private Sub TxtIAmSure_TextChanged(sender As Object, e As EventArgs) Handles TxtIAmSure.TextChanged
        ' The text is trimmed and compared without regard to case, so " i am SURE " unlocks the
        ' digit choices, and any other text locks them again.
        Dim isSure As Boolean = TxtIAmSure.Text.Trim.Equals("I am sure", StringComparison.OrdinalIgnoreCase)
        Rdo3Digits.Enabled = isSure
        Rdo4Digits.Enabled = isSure
        Rdo5Digits.Enabled = isSure
        Rdo6Digits.Enabled = isSure
    End Sub

    Private Sub FrmOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' When the settings are dirty, Yes saves and No discards them. No is the default button,
        ' so pressing Enter discards.
        If _settings.isSettingsDirty Then
            Dim result = MessageBox.Show(Me, "Do you want to save your settings?", "Save", MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = System.Windows.Forms.DialogResult.Yes Then
                _settings.SaveSettings()
            Else
                _settings.CancelSettings()
            End If
        End If
    End Sub

    Private Sub FrmOptions_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        Try
            ' Uses the owner's name when there is one, so the help link opens for the form that
            ' opened this dialog.
            If Owner Is Nothing Then
                TELSAVIASettings.LaunchHelpLink(Name)
            Else
                TELSAVIASettings.LaunchHelpLink(Owner.Name)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            SetupControls()
            ' The timer is created only after the controls are filled. If setup throws, it is
            ' never created, which is why the closing handler checks it for Nothing.
            _dirtyTimer = New Timer() With {.Interval = 500}
            _dirtyTimer.Start()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Set in Finally, so change handlers start writing to the settings even when setup
            ' failed.
            _isLoaded = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub SetupControls()
        ' Without a helper, the port list is read directly from the system; otherwise it comes
        ' from the helper.
        If _comHelper Is Nothing Then
            CboSerialPort.Items.AddRange(ComHelper.GetAvailableComports.ToArray)
        Else
            CboSerialPort.Items.AddRange(_comHelper.GetComports.ToArray)
        End If
        ' If no item equals the saved port, selection stays 0 and the first port in the list is
        ' shown.
        Dim index, selection As Integer
        For Each item In CboSerialPort.Items
            If CStr(item).Equals(_settings.SerialPort) Then
                selection = index
                Exit For
            End If
            index += 1
        Next
        CboSerialPort.SelectedIndex = selection

        CboCodeEntryDelay.SelectedIndex = _settings.CodeEntryDelay
        CboGuestDoorBell.SelectedIndex = _settings.GuestDoorBell
        CboAnnouncementBell.SelectedIndex = _settings.AnnouncementBell
        CboRingDoorBell.SelectedIndex = _settings.RingTheBell
        CboWaitFor.SelectedIndex = _settings.WaitFor
        ' A stored value of -1 is shown as the third entry. Choosing that entry later writes 2
        ' back, not -1.
        If _settings.UnlockDoorFor = -1 Then
            CboUnlockDoor.SelectedIndex = 2
        Else
            CboUnlockDoor.SelectedIndex = _settings.UnlockDoorFor
        End If

        _originalNums = _settings.NumberOfDigits
        ' Stored codes 1 to 3 map to 3, 4 and 5 digits. Any other value, including 4, checks the
        ' 6-digit button.
        Select Case _settings.NumberOfDigits
            Case 1
                Rdo3Digits.Checked = True
            Case 2
                Rdo4Digits.Checked = True
            Case 3
                Rdo5Digits.Checked = True
            Case Else
                Rdo6Digits.Checked = True
        End Select
    End Sub

    Public Sub New(ByRef settings As TELSAVIASettings, ByRef comHelper As ComHelper)
        _settings = settings
        _comHelper = comHelper
        InitializeComponent()
        ' Runs after InitializeComponent, so when no helper is passed, SetupControls still lists
        ' ports from the system and not from this new helper.
        If _comHelper Is Nothing Then _comHelper = New ComHelper(_settings)
    End Sub

    Private Sub Rdo3Digits_CheckedChanged(sender As Object, e As EventArgs) _
        Handles Rdo3Digits.CheckedChanged, Rdo4Digits.CheckedChanged, Rdo5Digits.CheckedChanged, Rdo6Digits.CheckedChanged
        ' Only Rdo3Digits.Enabled is checked, since the text handler enables or disables all four
        ' buttons together. During load the guard stops the initial check from being written back.
        If _isLoaded AndAlso Rdo3Digits.Enabled Then
            If Rdo3Digits.Checked Then
                ' Radio buttons map to codes 1 to 4, two less than the digit count they stand for.
                _settings.NumberOfDigits = 1
            ElseIf Rdo4Digits.Checked Then
                _settings.NumberOfDigits = 2
            ElseIf Rdo5Digits.Checked Then
                _settings.NumberOfDigits = 3
            ElseIf Rdo6Digits.Checked Then
                _settings.NumberOfDigits = 4
            End If

        End If
    End Sub

    Private Sub _dirtyTimer_Tick(sender As Object, e As EventArgs) Handles _dirtyTimer.Tick
        ' Polling covers changes made anywhere on the settings object, including by the
        ' friendly-name dialog.
        BtnSave.Enabled = _settings.isSettingsDirty
    End Sub

    Private Sub CboCodeEntryDelay_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles _
            CboUnlockDoor.SelectedIndexChanged, CboWaitFor.SelectedIndexChanged, CboRingDoorBell.SelectedIndexChanged,
            CboAnnouncementBell.SelectedIndexChanged, CboGuestDoorBell.SelectedIndexChanged,
            CboCodeEntryDelay.SelectedIndexChanged
        ' One handler serves all six lists, and the sender picks which setting receives its
        ' SelectedIndex. This handler has no _isLoaded guard, so filling the lists at load also
        ' assigns their values.
        Dim box As ComboBox = CType(sender, ComboBox)
        If box Is CboCodeEntryDelay Then
            _settings.CodeEntryDelay = box.SelectedIndex
        ElseIf box Is CboGuestDoorBell Then
            _settings.GuestDoorBell = box.SelectedIndex
        ElseIf box Is CboAnnouncementBell Then
            _settings.AnnouncementBell = box.SelectedIndex
        ElseIf box Is CboRingDoorBell Then
            _settings.RingTheBell = box.SelectedIndex
        ElseIf box Is CboWaitFor Then
            _settings.WaitFor = box.SelectedIndex
        ElseIf box Is CboUnlockDoor Then
            _settings.UnlockDoorFor = box.SelectedIndex
        End If
    End Sub

    Private Sub CboSerialPort_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles CboSerialPort.SelectedIndexChanged
        ' The guard stops the selection made during load from replacing the helper.
        If _isLoaded Then
            _settings.SerialPort = CboSerialPort.SelectedItem.ToString
            ' The port of the previous helper is released before the new one takes its place.
            If _comHelper.IsTELSAVIAPortOpen Then _comHelper.CloseTELSAVIAPort()
            ' And Now We should connect 
            _comHelper = New ComHelper(_settings.SerialPort)
        End If
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        _settings.SaveSettings()
        ' For example, digits loaded as 2 and saved as 4 shows the notice once. Then the baseline
        ' becomes 4, so saving again shows nothing.
        If _settings.NumberOfDigits <> _originalNums Then
            MessageBox.Show("You will need to log out of Zalnevel for the settings to take affect.", "Settings",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        _originalNums = _settings.NumberOfDigits
        BtnSave.Enabled = _settings.isSettingsDirty
    End Sub

    Private Sub _settings_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) _
        Handles _settings.PropertyChanged
        ' Converts the stored code to an actual count: 1 becomes 3 digits and 4 becomes 6.
        TELSAVIASettings.NumDigits = _settings.NumberOfDigits + 2
    End Sub

    Private Sub BtnSetName_Click(sender As Object, e As EventArgs) Handles BtnSetName.Click
        Try
            ' The port name must contain "COM". Otherwise the port list is focused and dropped
            ' open so the user can pick one.
            If Not _settings.SerialPort.Contains("COM") Then
                MessageBox.Show(Me, $"A Serial Port is not selected.{Environment.NewLine}Please set a Serial Port",
                                "COM Port Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                CboSerialPort.Select()
                CboSerialPort.DroppedDown = True
            Else
                ' OrElse means the port is opened only when it is not already open.
                If _comHelper.IsTELSAVIAPortOpen OrElse _comHelper.OpenTELSAVIAPort Then
                    _settings.SerialNumber =
                        _comHelper.TransmitToTELSAVIA(_comHelper.TcSerialNumber, Constants.TransmitUsage.SerialNumber, True)
                    ' "timedout" is the reply that marks a failed exchange. It is reported to the
                    ' user and logged, and the naming dialog is skipped.
                    If _settings.SerialNumber Is "timedout" Then
                        MessageBox.Show(
                                $"Unable to communicate with the TELSAVIA on: {_comHelper.ComPort} {Environment.NewLine}Please Verify Connections from the Computer to the TELSAVIA.{Environment.NewLine}If Problems Persist Please contact Zalnevel Technical Support" & ControlChars.NewLine & "(555) 010-0142")
                        ComHelper.WriteToLogFile($"Unable to communicate with the TELSAVIA: {_comHelper.ComPort}")
                    Else
                        ' The naming dialog gets the same settings object, so any changes it makes
                        ' show up in the dirty flag here.
                        Using friendlyNameForm As New FrmFriendlyName(_settings)
                            friendlyNameForm.ShowDialog(Me)
                        End Using
                    End If
                Else
                    MessageBox.Show(
                            $"Unable to open the Comport: {_comHelper.ComPort} {Environment.NewLine}Please Verify Connections from the Computer to the TELSAVIA.{Environment.NewLine}If Problems Persist Please contact Zalnevel Technical Support" & ControlChars.NewLine & "(555) 010-0142")
                    ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelper.ComPort}")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmOptions_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' The port and the timer are released when the dialog closes.
        If _comHelper.IsTELSAVIAPortOpen Then _comHelper.CloseTELSAVIAPort()
        ' The timer may be Nothing if setup failed before it was created.
        If _dirtyTimer IsNot Nothing Then _dirtyTimer.Dispose()
    End Sub
End Class
