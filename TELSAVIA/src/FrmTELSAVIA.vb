' Main window that checks its command-line arguments, loads one school's settings into check boxes
' and radio groups, and writes each user change straight back into that settings object. The
' constructor only records an argument problem in _closeOnError. The Load handler first refuses to
' run beside the monitor process, then reports any argument error, checks the database version,
' fills the controls and finally sets _isLoaded. Closing may save the enable flag, saves dirty
' main settings and disposes the COM helper, which the options and transmit dialogs also use. Two
' window messages show and remove a lock splash over the open forms.
Imports System.ComponentModel
Imports System.IO
Imports TELSAVIA.Utils.Constants
Imports TELSAVIA.Utils

Public NotInheritable Class FrmTELSAVIA
    ''' <summary>
    ''' Enable flag as read from settings. FormClosing compares it with the check box to decide
    ''' whether to ask about saving.
    ''' </summary>
    Private _isEnabled As Boolean
    ''' <summary>
    ''' Assigned only in SetupControls, so it stays Nothing when Load stops early. FormClosing
    ''' checks for that, but the click and check handlers use it directly.
    ''' </summary>
    Private _settings As TELSAVIASettings
    ''' <summary>
    ''' Set at the end of a normal Load. Before that, the radio handlers ignore events so the
    ''' selections made in SetupControls are not written back, and the enable notice is not shown.
    ''' </summary>
    Private _isLoaded As Boolean
    ''' <summary>
    ''' Handed to the options and transmit dialogs and disposed with ?. on closing, so a Nothing
    ''' value does not throw there.
    ''' </summary>
    Private WithEvents _comHelper As ComHelper
    ''' <summary>
    ''' 0 means the arguments parsed. 1 to 4 pick the error message that FrmTELSAVIA_Load shows before
    ''' closing, because the constructor itself does not close the form.
    ''' </summary>
    Private _closeOnError As Integer = 0
    ''' <summary>
    ''' The last two arguments are read from the end of the array. For "prog.exe x 12 34" the user
    ''' id is 12 and the school id is 34, whatever comes before them.
    ''' </summary>
    Private _userId As Integer
    Private _schoolId As Integer

    ''' <summary>
    ''' Limits the log-out notice in the enable handler to one showing per run of the form.
    ''' </summary>
    Private msgShown As Boolean
    ''' <summary>
    ''' Stops LockExtra from opening a second splash while one is up. The unlock message clears it.
    ''' </summary>
    Private isLocked As Boolean
    ''' <summary>
    ''' Size returned by RepositionOpenForms and enlarged in LockExtra before it reaches the splash.
    ''' </summary>
    Private maxSize As New Size
    Private lockScreen As LockScreenHelper.LockSplash = Nothing
    ''' <summary>
    ''' Created on the first lock message and kept, so the unlock message can restore the same
    ''' forms.
    ''' </summary>
    Private _formLoop As LockScreenHelper.FormIterate

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Lblversion.Text = $"TELSAVIA Version: {My.Application.Info.Version.Major}.{My.Application.Info.Version.Minor}.{My.Application.Info.Version.Build}"

        Dim args As String()
        args = Environment.GetCommandLineArgs
        ' The first element is the program path, so a count under two means no real arguments were
        ' passed.
        If args Is Nothing OrElse args.Length < 2 Then
            _closeOnError = 1
            Return
        End If
        ' Stores the first non-Nothing entry in ConnectionString, a member declared outside this
        ' class.
        For i As Integer = 0 To args.Length - 1
            ConnectionString = args(i)
            If (ConnectionString IsNot Nothing) Then
                Exit For
            End If
        Next
        If (ConnectionString Is Nothing) Then
            _closeOnError = 2
            Return
        End If

        Dim idArg As Integer
        ' An id that is not an integer stops parsing here, so later fields keep their defaults.
        If Not Integer.TryParse(args(args.Length - 2), idArg) Then
            _closeOnError = 3
            Return
        End If
        _userId = idArg
        ' Also copied to UserId, declared outside this class, for code that cannot reach this
        ' form's field.
        UserId = idArg

        Dim schArg As Integer
        If Not Integer.TryParse(args(args.Length - 1), schArg) Then
            _closeOnError = 4
            Return
        End If
        _schoolId = schArg

    End Sub

    Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnExit.Click
        Me.Close()

    End Sub


    Private Sub BtnOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOptions.Click
        Try
            ' The dialog receives this form's settings and COM helper objects rather than loading
            ' its own.
            Using frmOption As New FrmOptions(_settings, _comHelper)
                frmOption.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmTELSAVIA_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If _settings IsNot Nothing Then
                ' Asks only when the check box differs from the value loaded. Button2 makes No the
                ' default, so pressing Enter does not save.
                If Not _isEnabled = ChkEnableTELSAVIA.Checked Then
                    Dim msg As String = $"Do you want to save the TELSAVIA Enabled Value?{Environment.NewLine}{Environment.NewLine}" &
                            $"You will have to log out of Zalnevel to make the changes{Environment.NewLine}appear on the Person Information screen."
                    If MessageBox.Show(Me, msg, "Enabled",
                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) =
                                          DialogResult.Yes Then
                        _settings.ToggleTELSAVIAEnable(ChkEnableTELSAVIA.Checked, _schoolId)
                    End If
                End If
                Cursor = Cursors.WaitCursor
                ' Main settings are saved whenever they are dirty, whatever the answer to the
                ' enable question.
                If _settings.isMainDirty Then
                    _settings.SaveMain()
                End If
            End If

            Cursor = Cursors.WaitCursor
            ' Disposed after saving, so no dialog can still be using the helper.
            _comHelper?.Dispose()

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Function IsMonitorRunning() As Boolean
        '
        ' Is TELSAVIA Monitor already running?
        '
        If Process.GetProcessesByName("TelsaViaMonitor").Length > 0 Then
            MessageBox.Show(Me, "The TELSAVIA Monitor is running. Close it and try again.", "TELSAVIA Monitor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return True
        End If
        Return False
    End Function

    Private Sub FrmTELSAVIA_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        Try
            ' The form's Name serves as the key for the help link.
            TELSAVIASettings.LaunchHelpLink(Me.Name)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub FrmTELSAVIA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs before the argument check, so a running monitor closes the form even when the
        ' arguments were bad, and only the monitor message appears.
        If IsMonitorRunning() Then
            Close()
            Return
        End If
        If _closeOnError = 0 Then
            'version check
            If GetDatabaseVersion() < MinDBVersion Then
                MessageBox.Show("You must Update Zalnevel before you can use the " & _
                                "TELSAVIA Extra!" & vbCrLf & vbCrLf & _
                                "Your installment of Zalnevel does not meet the ""TELSAVIA Extra"" " & _
                                "minimum version requirement: " & MinDBVersion.ToString() & _
                                " (2022.3)." & vbCrLf & vbCrLf & _
                                "Please use the ""Utilities \ Check for Online Update"" menu item in Zalnevel to update to the latest version.", "TELSAVIA Extra", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Close()
                Return
            End If
            Try
                SetupControls()
                LblCaption.Text = GetSchoolName(_schoolId)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            _isLoaded = True
        Else
            ' Each code set in the constructor maps to one message. The form closes in every case.
            Select Case _closeOnError
                Case 1
                    MessageBox.Show(Me, "This program is intended to be launched from Zalnevel.", "Error",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
                Case 2
                    MessageBox.Show(Me, "Invalid Connection String.", "Error", MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
                Case 3
                    MessageBox.Show(Me, "Invalid User ID.", "Error", MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
                Case 4
                    MessageBox.Show(Me, "Invalid School ID.", "Error", MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
            End Select
            Me.Close()
        End If

    End Sub

    Private Sub SetupControls()
        ' NumDigits is shared on the class and set to the school's NumberOfDigits plus two, so 4
        ' digits gives 6.
        _settings = New TELSAVIASettings(_schoolId)
        TELSAVIASettings.NumDigits = _settings.NumberOfDigits + 2

        ' Setting Checked raises CheckedChanged only if the value really changes. That handler
        ' writes back to _settings, which is why _settings is assigned first. If the value is
        ' unchanged, the edit button keeps its designer state.
        ChkAdditionalCodes.Checked = _settings.AdditionalCodes
        ChkRestrictedCodes.Checked = _settings.RestrictedCodes

        ' An unknown Accounts value selects Do Not Import, the same as the explicit case. The next
        ' two groups follow the same pattern.
        Select Case _settings.Accounts
            Case ImportType.IncludeHidden
                RdgFDVHA.Checked = True
            Case ImportType.VisibleOnly
                RdgFDVAO.Checked = True
            Case ImportType.DoNotImport
                RdgFDDNI.Checked = True
            Case Else
                RdgFDDNI.Checked = True
        End Select

        Select Case _settings.Employees
            Case ImportType.IncludeHidden
                RdgEDVHA.Checked = True
            Case ImportType.VisibleOnly
                RdgEDVAO.Checked = True
            Case ImportType.DoNotImport
                RdgEDDNI.Checked = True
            Case Else
                RdgEDDNI.Checked = True
        End Select

        Select Case _settings.Vendors
            Case ImportType.IncludeHidden
                RdgELVHA.Checked = True
            Case ImportType.VisibleOnly
                RdgELVAO.Checked = True
            Case ImportType.DoNotImport
                RdgELDNI.Checked = True
            Case Else
                RdgELDNI.Checked = True
        End Select

        _isEnabled = _settings.TelsaviaEnabled
        ' This raises the enable handler, which sets the buttons. Its notice stays hidden because
        ' _isLoaded is still False.
        ChkEnableTELSAVIA.Checked = _isEnabled
        GroupBox1.Enabled = _isEnabled

    End Sub

    Private Sub ChkAdditionalCodes_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAdditionalCodes.CheckedChanged
        BtnEditAdditional.Enabled = ChkAdditionalCodes.Checked
        _settings.AdditionalCodes = ChkAdditionalCodes.Checked
    End Sub

    Private Sub ChkRestrictedCodes_CheckedChanged(sender As Object, e As EventArgs) Handles ChkRestrictedCodes.CheckedChanged
        BtnEditRestricted.Enabled = ChkRestrictedCodes.Checked
        _settings.RestrictedCodes = ChkRestrictedCodes.Checked
    End Sub

    Private Function isCommPortSelected() As Boolean
        ' Any port name containing "COM" passes, such as "COM3". An empty name fails and shows the
        ' notice.
        If Not _settings.SerialPort.Contains("COM") Then
            MessageBox.Show(Me, $"A Comm Port is not selected.{Environment.NewLine}" &
                    "Please review the TELSAVIA options",
                    "Comm Port Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub BtnTransmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnTransmit.Click
        Try
            If isCommPortSelected() Then
                Using frm As New FrmTransmit(_comHelper, _settings)
                    frm.ShowDialog(Me)
                End Using
            Else
                ' With no port chosen, the options dialog opens so the user can pick one.
                BtnOptions.PerformClick()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnEditAdditional_Click(sender As Object, e As EventArgs) Handles BtnEditAdditional.Click
        Try
            ' Loads the code lists only if any of them is missing, so the first edit fixes the
            ' enrolled and employed filters used.
            CheckLists(False)

            Using frmAdditionalCode As New FrmAdditionalCodes(_schoolId)
                frmAdditionalCode.ShowDialog(Me)
            End Using

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub BtnEditRestricted_Click(sender As Object, e As EventArgs) Handles BtnEditRestricted.Click
        Try
            CheckLists(False)

            Using frmRestrictedCode As New FrmRestrictedCodes(_schoolId)
                frmRestrictedCode.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub CheckLists(clearList As Boolean)
        Try
            Cursor = Cursors.WaitCursor
            ' Passing True empties the lists first, which forces a reload with the current filter
            ' boxes.
            If clearList Then
                CodeLists.ClearAllLists()
            End If
            If CodeLists.PersonCodes Is Nothing OrElse CodeLists.AdditionalCodes Is Nothing OrElse CodeLists.RestrictedCodes Is Nothing Then
                CodeLists.LoadLists(_settings, CkBxEnrolled.Checked, CkBxEmployed.Checked)
            End If
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Also runs during SetupControls, so the button states always follow the loaded flag.
    ''' </summary>
    Private Sub ChkEnableTELSAVIA_CheckedChanged(sender As Object, e As EventArgs) Handles ChkEnableTELSAVIA.CheckedChanged
        Dim enabled As Boolean = ChkEnableTELSAVIA.Checked
        GroupBox1.Enabled = enabled
        BtnMonitor.Enabled = enabled
        BtnOptions.Enabled = enabled
        BtnTransmit.Enabled = enabled
        If _isLoaded AndAlso (Not msgShown) Then
            msgShown = True
            Dim msg As String = $"You will have to log out of Zalnevel to make the changes{Environment.NewLine}" &
                    $"appear on the Person Information screen."

            MessageBox.Show(Me, msg, "TELSAVIA Setting", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three radios and fires for both the one unchecked and the one
    ''' checked. It reads the final state, and the Else branch stands for Do Not Import.
    ''' </summary>
    Private Sub RdgFDDNI_CheckedChanged(sender As Object, e As EventArgs) Handles RdgFDDNI.CheckedChanged, RdgFDVHA.CheckedChanged, RdgFDVAO.CheckedChanged
        If Not _isLoaded Then
            Exit Sub
        End If
        If RdgFDVHA.Checked Then
            _settings.Accounts = ImportType.IncludeHidden
        ElseIf RdgFDVAO.Checked Then
            _settings.Accounts = ImportType.VisibleOnly
        Else
            _settings.Accounts = ImportType.DoNotImport
        End If
    End Sub

    Private Sub RdgEDDNI_CheckedChanged(sender As Object, e As EventArgs) Handles RdgEDDNI.CheckedChanged, RdgEDVHA.CheckedChanged, RdgEDVAO.CheckedChanged
        If Not _isLoaded Then
            Exit Sub
        End If
        If RdgEDVHA.Checked Then
            _settings.Employees = ImportType.IncludeHidden
        ElseIf RdgEDVAO.Checked Then
            _settings.Employees = ImportType.VisibleOnly
        Else
            _settings.Employees = ImportType.DoNotImport
        End If
    End Sub

    Private Sub RdgELDNI_CheckedChanged(sender As Object, e As EventArgs) Handles RdgELDNI.CheckedChanged, RdgELVHA.CheckedChanged, RdgELVAO.CheckedChanged
        If Not _isLoaded Then
            Exit Sub
        End If
        If RdgELVHA.Checked Then
            _settings.Vendors = ImportType.IncludeHidden
        ElseIf RdgELVAO.Checked Then
            _settings.Vendors = ImportType.VisibleOnly
        Else
            _settings.Vendors = ImportType.DoNotImport
        End If
    End Sub

    Private Sub BtnMonitor_Click(sender As Object, e As EventArgs) Handles BtnMonitor.Click
        If isCommPortSelected() Then
            If (File.Exists(My.Application.Info.DirectoryPath & "\TELSAVIAMonitor.exe")) Then
                Dim processStartInfo As ProcessStartInfo = New ProcessStartInfo
                processStartInfo.FileName = Path.Combine(My.Application.Info.DirectoryPath, "TELSAVIAMonitor.exe")
                ' Passes the serial port and an encoded value as two space-separated arguments.
                ' Then this form closes, and IsMonitorRunning blocks reopening it while the
                ' monitor runs.
                processStartInfo.Arguments = $"{_settings.SerialPort} {SimpleEncrypt("2y75Pe6GNN")}"
                processStartInfo.WindowStyle = ProcessWindowStyle.Normal
                processStartInfo.UseShellExecute = True
                processStartInfo.ErrorDialog = True
                Process.Start(processStartInfo)
                Me.Close()
            Else
                MessageBox.Show(Me, $"Unable to find TELSAVIAMonitor.exe.{Environment.NewLine}{Environment.NewLine}" &
                                "TELSAVIA is not installed correctly.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    Private Sub LblCaption_MouseDoubleClick(sender As Object, e As EventArgs) Handles LblCaption.MouseDoubleClick
        Try

            Dim msg As String

            ' Ctrl is tested before Alt, so Ctrl+Alt double-click takes the logging path only.
            If My.Computer.Keyboard.CtrlKeyDown Then
                Using frm As New FrmPassword
                    Dim result As DialogResult = frm.ShowDialog(Me)
                    If Not result = DialogResult.OK Then Return
                    'Fall through to here if password entered
                    If My.Computer.FileSystem.FileExists(LogFile) Then _
                        My.Computer.FileSystem.DeleteFile(LogFile)
                    ' Old files are deleted first, then the current time is written as the whole
                    ' content. The file's presence is what matters to its readers.
                    My.Computer.FileSystem.WriteAllText(LogFile, Now.ToString, False)
                    msg = "Logging is enabled."
                    MessageBox.Show(Me, msg, "Logging", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Using
                Exit Sub
            End If
            If My.Computer.Keyboard.AltKeyDown Then
                msg = "Do you want to increase the comport timeout to 15 seconds?"
                If MessageBox.Show(Me, msg, "Timeout",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) =
                                DialogResult.Yes Then
                    If My.Computer.FileSystem.FileExists(TimeOutFile) _
                        Then My.Computer.FileSystem.DeleteFile(TimeOutFile)
                    My.Computer.FileSystem.WriteAllText(TimeOutFile, Now.ToString, False)
                    msg = "Timeout has been increased to 15 seconds."
                    MessageBox.Show(Me, msg, "Timeout",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            ' Shows the full exception text, stack included, unlike the other handlers.
            MessageBox.Show(Me, ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Lock Screen Code"

    ''' <summary>
    ''' Overrides the <see cref="WndProc">WndProc</see> of the form.
    ''' </summary>
    ''' <param name="m">Message to send to the application.</param>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' On this message, open forms are moved and the splash is shown. Returning before
        ' MyBase.WndProc keeps the message from default handling. ShowDialog inside LockExtra runs
        ' a nested message loop, so the unlock message is handled while this call is still
        ' waiting.
        If m.Msg = 33360L Then
            If _formLoop Is Nothing Then
                _formLoop = New LockScreenHelper.FormIterate(Me.Name)
            End If
            maxSize = _formLoop.RepositionOpenForms
            Me.Invoke(New MethodInvoker(AddressOf LockExtra))
            Exit Sub
        End If

        ' Closes and releases the splash, letting the waiting ShowDialog return, then restores the
        ' forms moved on lock.
        If m.Msg = 34736L Then
            If Not lockScreen Is Nothing Then
                lockScreen.Close()
                lockScreen.Dispose()
                lockScreen = Nothing
                isLocked = False
            End If
            ' This runs even when no splash was open, once a lock message has come.
            If _formLoop IsNot Nothing Then _formLoop.RestoreOpenFormPositions()
            Exit Sub
        End If

        MyBase.WndProc(m)

    End Sub


    ''' <summary>
    ''' Starts the <see cref="LockScreenHelper.LockSplash">Lock Screen</see>.
    ''' </summary>
    Private Sub LockExtra()
        ' A repeated lock message while the splash is up is ignored. Note that maxSize has already
        ' been overwritten by then.
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        ' Widens and heightens the splash by 150 and 40 pixels beyond the measured size, so
        ' 800x600 becomes 950x640.
        maxSize.Width += 150 'adjust your position here
        maxSize.Height += 40
        lockScreen = New LockScreenHelper.LockSplash(Me, maxSize)
        lockScreen.ShowDialog(Me)
    End Sub
#End Region


End Class
