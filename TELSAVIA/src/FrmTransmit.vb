' Runs a keypad device over a serial port through a ComHelper and a settings object that the
' caller supplies and this form changes (serial number, number of codes). Inquire reads device
' information into the status list. Set Name stores the device serial number and opens a
' friendly-name dialog. Transmit loads the code lists, rejects duplicate, excessive or empty sets,
' and sends the configuration commands and the codes. It then compares a code dump from the device
' with the string it expected, and on a match records the run in the database. Each handler closes
' the port in its Finally block and leaves the status text ready for export to Notepad.
Imports System.ComponentModel
Imports System.Text
Imports TELSAVIA.Utils
Imports System.IO

''' <summary>
''' The status list box is both the on-screen progress log and the source of the Notepad export, so
''' every step reports through the UpdateStatus overloads.
''' </summary>
Public NotInheritable Class FrmTransmit

#Region "Variables"
    ''' <summary>
    ''' Comes from the constructor and may be rebuilt from _settings when Nothing. Handlers open the
    ''' port at the start of each operation and close it in their Finally blocks.
    ''' </summary>
    Private _comHelp As ComHelper
    ''' <summary>
    ''' Read for SchoolID, AdditionalCodes, AnnouncementBell, GuestDoorBell and FriendlyName.
    ''' Written with SerialNumber and NumberOfCodes, so the caller sees the device values after this
    ''' form closes.
    ''' </summary>
    Private _settings As TELSAVIASettings
    ''' <summary>
    ''' Format strings with one {0} slot, filled by String.Format before the text goes to
    ''' WriteSystemLog; failures use the first and a verified transmit uses the second.
    ''' </summary>
    Private ReadOnly _transmitError As String = "TELSAVIA Trans failed: {0}"
    Private ReadOnly _transmitSuccess As String = "TELSAVIA Trans success: {0}"
    ''' <summary>
    ''' Opened in the default browser by DisplayTroubleshootingInformation after the error box is
    ''' dismissed.
    ''' </summary>
    Private ReadOnly _telsaviaSupportURL As String = "https://support.example/docs/keyless-entry-system-communications-errors"
#End Region

#Region "Procedures"
    ''' <summary>
    ''' Removes the log file only if it exists. A delete failure appears in a message box and is not
    ''' rethrown, so callers go on regardless.
    ''' </summary>
    Private Sub DeleteFile()
        If File.Exists(Constants.LogFile) Then
            Try
                File.Delete(Constants.LogFile)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' BtnNotepad changes only while it is visible, so a hidden Notepad button keeps its current
    ''' Enabled state. DoEvents lets the new button states paint before the blocking serial calls
    ''' that usually follow.
    ''' </summary>
    Private Sub ToggleButtons(ByVal enable As Boolean)
        BtnExit.Enabled = enable
        BtnInquire.Enabled = enable
        BtnTransmit.Enabled = enable
        If BtnNotepad.Visible Then
            BtnNotepad.Enabled = enable
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the same queries as BtnInquire_Click, but builds the helper before opening the port. A
    ''' failed open is only reported, and the device queries still run.
    ''' </summary>
    Private Sub Inquire()
        Try
            ComHelper.WriteToLogFile(String.Empty)
            ComHelper.WriteToLogFile("BtnInquire_Click")
            Cursor = Cursors.WaitCursor

            ToggleButtons(False)

            If _comHelp Is Nothing Then
                _comHelp = New ComHelper(_settings)
            End If

            If Not _comHelp.OpenTELSAVIAPort Then
                UpdateStatus($"Unable to open the Comport: {_comHelp.ComPort}", True)
                ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelp.ComPort}")
            End If

            'Display Message
            UpdateStatus("Keyless Entry System Information:", True)

            'Setup Progress Bar
            PbTransmit.Minimum = 0
            ' Five IncrementProgressBar calls follow against a maximum of 4. IncrementProgressBar
            ' stops at Maximum, so the fifth call does nothing instead of throwing.
            PbTransmit.Maximum = 4
            PbTransmit.Value = 0
            Application.DoEvents()

            '** SOFTWARE BUILD DATE **
            Dim message As String = _comHelp.TransmitToTELSAVIA(_comHelp.TcBuildDate, Constants.TransmitUsage.BuildDate, True)
            ' An empty reply adds no status line, so a silent device simply leaves out the build
            ' date.
            If (message.Length > 0) Then UpdateStatus("-- Software Build Date: " + message, True)
            IncrementProgressBar()

            '** Serial Number **
            message = SerialNumberCheck()
            UpdateStatus("-- Serial Number: " + message, True)
            IncrementProgressBar()

            '** Friendly Name **
            message = _settings.GetFriendlyName()
            UpdateStatus("-- TELSAVIA Friendly Name: " + message, True)
            IncrementProgressBar()

            '** Model ID Number **
            message = _comHelp.TransmitToTELSAVIA(_comHelp.TcModelIDNumber, Constants.TransmitUsage.ModelIDNumber, True)
            If (message.Length > 0) Then UpdateStatus("-- Model ID Number: " + message, True)
            IncrementProgressBar()

            '** Number of Codes **
            message = _comHelp.TransmitToTELSAVIA(_comHelp.TcNumberofCodes, Constants.TransmitUsage.NumberofCodes, True)
            ' The settings take the reply of a separate query for the same value, not the message
            ' shown on the next line.
            _settings.NumberOfCodes = _comHelp.TransmitToTELSAVIA(_comHelp.TcNumberofCodes, Constants.TransmitUsage.NumberofCodes, True)
            If (message.Length > 0) Then UpdateStatus("-- Number of Codes: " + message, True)
            IncrementProgressBar()

            '** Beep **
            _comHelp.TransmitToTELSAVIA(_comHelp.TcBeepLong, Constants.TransmitUsage.BeepLong, True)

            UpdateStatus(String.Empty, True)

            PbTransmit.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs after success, an exception or an early exit alike: it closes the port, fills
            ' the bar, shows the Notepad button and restores the buttons and cursor.
            _comHelp.CloseTELSAVIAPort()
            PbTransmit.Value = PbTransmit.Maximum
            BtnNotepad.Visible = True
            ToggleButtons(True)
            Cursor = Cursors.Default
            ComHelper.WriteToLogFile(String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the previous status before it opens the port. It lists the friendly name first, then
    ''' build date, serial number, model ID and code count, and ends with a long beep.
    ''' </summary>
    Private Sub BtnInquire_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInquire.Click
        Try
            LstStatus.Items.Clear()
            PbTransmit.Minimum = 0
            PbTransmit.Maximum = 4
            PbTransmit.Value = 0

            ' A Return inside the Try still runs the Finally block, which closes the port, fills
            ' the bar and re-enables the buttons.
            If Not _comHelp.OpenTELSAVIAPort Then
                UpdateStatus($"Inquire: Unable to open the Comport: {_comHelp.ComPort}", True)
                ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelp.ComPort}")
                Return
            End If
            Cursor = Cursors.WaitCursor
            ComHelper.WriteToLogFile(String.Empty)
            ComHelper.WriteToLogFile("BtnInquire_Click")
            ToggleButtons(False)

            'Setup COM Objects.
            If _comHelp Is Nothing Then
                _comHelp = New ComHelper(_settings)
            End If

            'Display Message
            UpdateStatus("Keyless Entry System Information:", True)

            '** Friendly Name **
            Dim message As String = _settings.GetFriendlyName()
            ' IIf evaluates both branches and returns Object, hence the ToString. A Nothing or
            ' empty name shows as "Not Configured".
            UpdateStatus("-- Friendly Name: " & IIf(String.IsNullOrEmpty(message), "Not Configured", message).ToString(), True)
            IncrementProgressBar()

            '** SOFTWARE BUILD DATE **
            message = _comHelp.TransmitToTELSAVIA(_comHelp.TcBuildDate, Constants.TransmitUsage.BuildDate, True)
            If (message.Length > 0) Then UpdateStatus("-- Software Build Date: " + message, True)
            IncrementProgressBar()

            '** Serial Number **
            message = SerialNumberCheck()
            UpdateStatus("-- Serial Number: " + message, True)
            IncrementProgressBar()

            '** Model ID Number **
            message = _comHelp.TransmitToTELSAVIA(_comHelp.TcModelIDNumber, Constants.TransmitUsage.ModelIDNumber, True)
            If (message.Length > 0) Then UpdateStatus("-- Model ID Number: " + message, True)
            IncrementProgressBar()

            '** Number of Codes **
            message = _comHelp.TransmitToTELSAVIA(_comHelp.TcNumberofCodes, Constants.TransmitUsage.NumberofCodes, True)
            _settings.NumberOfCodes = _comHelp.TransmitToTELSAVIA(_comHelp.TcNumberofCodes, Constants.TransmitUsage.NumberofCodes, True)
            If (message.Length > 0) Then UpdateStatus("-- Number of Codes: " + message, True)
            IncrementProgressBar()

            '** Beep **
            _comHelp.TransmitToTELSAVIA(_comHelp.TcBeepLong, Constants.TransmitUsage.BeepLong, True)

            UpdateStatus(String.Empty, True)

            PbTransmit.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Same cleanup as Inquire, plus a refresh so the full bar paints before the buttons
            ' come back.
            _comHelp.CloseTELSAVIAPort()
            PbTransmit.Value = PbTransmit.Maximum
            PbTransmit.Refresh()
            Application.DoEvents()
            BtnNotepad.Visible = True
            ToggleButtons(True)
            Cursor = Cursors.Default
            ComHelper.WriteToLogFile(String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a batch in one BeginUpdate/EndUpdate pair so the list repaints once. Each line goes
    ''' through the Boolean overload, so none of them reaches the log file.
    ''' </summary>
    Private Sub UpdateStatus(ByVal message As List(Of String))
        LstStatus.BeginUpdate()
        For Each m As String In message
            UpdateStatus(m, False)
        Next
        LstStatus.EndUpdate()
    End Sub

    ''' <summary>
    ''' Overload resolution picks this version when the second argument is an Integer such as 1, and
    ''' the Boolean version when it is True. Only a value of 1 here also writes the line to the log
    ''' file.
    ''' </summary>
    Private Sub UpdateStatus(ByVal message As String, ByVal writeToLog As Int32)
        Dim loops As Integer
        ' Collapses runs of spaces. Each Replace pass roughly halves a run: four spaces become
        ' two, then one, in two passes. The counter caps the loop at 26 passes.
        Do While message.Contains("  ")
            message = message.Replace("  ", " ")
            If loops = 25 Then Exit Do
            loops += 1
        Loop

        LstStatus.BeginUpdate()
        LstStatus.Items.Add(message)
        ' Scrolls so the newest line is always visible.
        LstStatus.TopIndex = LstStatus.Items.Count - 1
        LstStatus.EndUpdate()
        Application.DoEvents()
        If writeToLog = 1 Then
            ComHelper.WriteToLogFile(message)
        End If
    End Sub

    ''' <summary>
    ''' Called with True throughout the form. It shows the text without batching the repaint and
    ''' never writes to the log file, which makes it usable inside the list overload's BeginUpdate
    ''' block.
    ''' </summary>
    Private Sub UpdateStatus(ByVal message As String, Optional ByVal sleep As Boolean = True)
        Dim loops As Integer

        Do While message.Contains("  ")
            message = message.Replace("  ", " ")
            If loops = 25 Then Exit Do
            loops += 1
        Loop

        LstStatus.Items.Add(message)
        LstStatus.TopIndex = LstStatus.Items.Count - 1
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Closing the form raises FrmTransmit_Closing, which closes the port if it is still open.
    ''' </summary>
    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' The fields are set before InitializeComponent, but UpdateStatus needs LstStatus, so its
    ''' calls come only after the designer call. A helper created here goes only into the field; the
    ''' caller's ByRef variable stays unchanged.
    ''' </summary>
    Public Sub New(ByRef comHelp As ComHelper, ByRef settings As TELSAVIASettings)
        'This call is required by the Windows Form Designer.
        _comHelp = comHelp
        _settings = settings
        InitializeComponent()

        If _comHelp Is Nothing Then
            _comHelp = New ComHelper(_settings)
        End If
        If Not _comHelp.OpenTELSAVIAPort Then
            UpdateStatus($"Unable to open the Comport: {_comHelp.ComPort}", True)
            ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelp.ComPort}")
        End If
        ' The serial number goes straight into the settings without the "hello" or empty-reply
        ' handling of SerialNumberCheck. The port opened above stays open until a handler's
        ' Finally or the Closing handler closes it.
        _settings.SerialNumber = _comHelp.TransmitToTELSAVIA(_comHelp.TcSerialNumber, Constants.TransmitUsage.SerialNumber, True)
    End Sub


    ''' <summary>
    ''' Writes every status line to output.txt in the application folder, replacing any earlier file
    ''' because append is False. It then opens that file with its associated program through the
    ''' shell. The For Each casts every item to String; UpdateStatus adds only strings.
    ''' </summary>
    Private Sub BtnNotepad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNotepad.Click
        ' Path and file name
        Dim logPath As String = My.Application.Info.DirectoryPath & "\output.txt"

        Dim strLine As New StringBuilder()

        For Each line As String In LstStatus.Items
            strLine.AppendLine(line)
        Next

        My.Computer.FileSystem.WriteAllText(logPath, strLine.ToString(), False)

        ' Show the log file
        Process.Start(New ProcessStartInfo() With {
                .FileName = logPath,
                .WindowStyle = ProcessWindowStyle.Normal,
                .UseShellExecute = True,
                .ErrorDialog = True
            })
    End Sub

    ''' <summary>
    ''' Sorts the caller's list in place and returns a list whose index 0 is a new accumulator item.
    ''' Its CodeToTransmit collects every chosen code in CodeLists order: person codes first, then
    ''' additional codes, not sorted order. The items after it are the shared CodeLists objects,
    ''' whose CodeToTransmit is overwritten here. For entries "1234" then "5678", item 1 gets
    ''' TcCodeListStart + "1234", item 2 gets TcCodeListAppend + "5678", and the accumulator appends
    ''' "1234" then "5678".
    ''' </summary>
    Private Function GetCodes(ByVal codesToTransmit As List(Of String)) As List(Of BasicTELSAVIAItem)
        'Prepare list of codes we will actually transmit
        codesToTransmit.Sort()
        Dim transmitList As New List(Of BasicTELSAVIAItem)()

        'Add first object to transmitList for total string, will pass with code count below
        transmitList.Add(New BasicTELSAVIAItem())
        ' The counter spans both loops, so only the first matched code, person or additional, gets
        ' the start prefix; every later one gets the append prefix.
        Dim xcodes As Integer = 1

        For Each item As BasicTELSAVIAItem In CodeLists.PersonCodes
            ' Membership is checked per list entry. Restricted codes were already removed from
            ' codesToTransmit by the caller, so their entries are skipped here.
            If codesToTransmit.Contains(item.Code) Then
                transmitList(0).CodeToTransmit += item.Code
                If (xcodes = 1) Then
                    item.CodeToTransmit = _comHelp.TcCodeListStart + item.Code
                Else
                    item.CodeToTransmit = _comHelp.TcCodeListAppend + item.Code
                End If
                transmitList.Add(item)                'List of codes to be transmitted
                xcodes += 1
            End If
        Next

        ' Additional codes follow the person codes in the accumulator. This order has to match the
        ' device's code dump for the validity check in BtnTransmit_Click to pass.
        For Each item As BasicTELSAVIAItem In CodeLists.AdditionalCodes
            If codesToTransmit.Contains(item.Code) Then
                transmitList(0).CodeToTransmit += item.Code
                If (xcodes = 1) Then
                    item.CodeToTransmit = _comHelp.TcCodeListStart + item.Code
                Else
                    item.CodeToTransmit = _comHelp.TcCodeListAppend + item.Code
                End If
                transmitList.Add(item)                'List of codes to be transmitted
                xcodes += 1
            End If
        Next
        Return transmitList
    End Function

    ''' <summary>
    ''' Builds the code file: a date-time header line, then one line per item from index 1, skipping
    ''' the accumulator. Each line holds the code, Constants.SEPERATOR, the name and a source label.
    ''' The Finally block moves the progress bar even if writing throws. GetCodes always adds the
    ''' accumulator, so Count is at least 1 here.
    ''' </summary>
    Private Sub CreateCodefile(ByVal transmitList As List(Of BasicTELSAVIAItem))
        Try
            If transmitList.Count > 0 Then
                UpdateStatus("Creating Code File...", True)
                'Now create codes.telsavia file
                Dim kescodes As New StringBuilder()
                kescodes.AppendLine($"{Now.ToShortDateString} {Now.ToShortTimeString}")
                For i As Integer = 1 To transmitList.Count - 1
                    ' Trims after joining, so a missing first or last name leaves no stray space.
                    Dim name As String = $"{transmitList(i).First.Trim()} {transmitList(i).Last.Trim()}".Trim
                    Dim table As String
                    ' A Table value of 1 gets the "Zalnevel" label; any other value gets
                    ' "TELSAVIA". The same rule labels the status lines in the second transmit
                    ' pass.
                    If transmitList(i).Table = 1 Then
                        table = "Zalnevel"
                    Else
                        table = "TELSAVIA"
                    End If
                    Dim strCode As String = transmitList(i).Code.Trim()
                    ' Record separator, used in readout.
                    kescodes.AppendLine($"{strCode}{Constants.SEPERATOR}{name} - [{table}]")
                Next
                If File.Exists(My.Application.Info.DirectoryPath & Constants.FILE_NAME) Then
                    ' Resets the attributes so a read-only file can still be deleted.
                    File.SetAttributes(My.Application.Info.DirectoryPath & Constants.FILE_NAME, FileAttributes.Normal)
                    File.Delete(My.Application.Info.DirectoryPath & Constants.FILE_NAME)
                End If

                ' Append is True, but the file was just deleted, so the result holds only this
                ' run's lines.
                My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & Constants.FILE_NAME, kescodes.ToString, True)
            End If
        Finally
            IncrementProgressBar()
        End Try
    End Sub

    ''' <summary>
    ''' Validates the code lists, sends the configuration commands, then sends the codes in two
    ''' passes. It checks the device's code dump against the expected string and stores the result.
    ''' Any validation or communication failure returns early, and the Finally block always does the
    ''' cleanup. The bar starts at a fixed 19 steps and gains two per loaded code, one for each
    ''' pass.
    ''' </summary>
    Private Sub BtnTransmit_Click(sender As Object, e As EventArgs) Handles BtnTransmit.Click
        Try
            LstStatus.Items.Clear()
            PbTransmit.Minimum = 0
            PbTransmit.Maximum = 19
            PbTransmit.Value = 0

            If Not _comHelp.OpenTELSAVIAPort Then
                UpdateStatus($"Transmit: Unable to open the Comport: {_comHelp.ComPort}", True)
                ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelp.ComPort}")
                ' Unlike the Inquire and Set Name handlers, a failed open here also shows the
                ' troubleshooting box and opens the support page.
                DisplayTroubleshootingInformation($"Transmit: Unable to open the Comport: {_comHelp.ComPort}", BtnTransmit.Text)
                Return
            End If

            Cursor = Cursors.WaitCursor
            ToggleButtons(False)
            ' dupeCodes ends up holding each distinct candidate code once. agregateDupeCodes gets
            ' each later occurrence: codes A, B, A, A give dupeCodes {A, B} and agregateDupeCodes
            ' {A, A}.
            Dim dupeCodes As New List(Of String)
            Dim agregateDupeCodes As New List(Of String)
            Dim restrictedCodes As New List(Of String)
            Dim message As String
            UpdateStatus("Transmit process beginning...", 1)
            IncrementProgressBar()

            ' The lists are cleared first so an earlier run leaves nothing behind. LoadLists reads
            ' the two check boxes from the FrmTELSAVIA default instance.
            CodeLists.ClearAllLists()
            ' The names of the FrmTELSAVIA check boxes suggest filters; only LoadLists decides how
            ' they are applied.
            CodeLists.LoadLists(_settings, FrmTELSAVIA.CkBxEnrolled.Checked, FrmTELSAVIA.CkBxEmployed.Checked)

            'Setup Progress bar.
            PbTransmit.Maximum += CodeLists.PersonCodes.Count * 2
            ' For example, 10 person codes and 5 additional codes give 19 + 20 + 10 = 49 steps.
            PbTransmit.Maximum += CodeLists.AdditionalCodes.Count * 2

            IncrementProgressBar()
            ' Collects each restricted code once. Restricted codes never count as duplicates and
            ' are removed before transmitting.
            For Each item As BasicTELSAVIAItem In CodeLists.RestrictedCodes
                If Not restrictedCodes.Contains(item.Code) Then
                    restrictedCodes.Add(item.Code)
                End If
            Next

            UpdateStatus("Looking for duplicate codes...", 1)

            ' Person codes become candidates only when SchoolID is positive. Otherwise only
            ' additional codes can be sent.
            If _settings.SchoolID > 0 Then
                For Each item As BasicTELSAVIAItem In CodeLists.PersonCodes
                    If Not restrictedCodes.Contains(item.Code) Then
                        If dupeCodes.Contains(item.Code) Then
                            agregateDupeCodes.Add(item.Code)
                        Else
                            dupeCodes.Add(item.Code)
                        End If
                    End If
                Next
            End If
            IncrementProgressBar()
            ComHelper.WriteToLogFile($"importing additional codes")

            If _settings.AdditionalCodes Then
                For Each item As BasicTELSAVIAItem In CodeLists.AdditionalCodes
                    If Not item.Restrict Then
                        If Not restrictedCodes.Contains(item.Code) Then
                            If dupeCodes.Contains(item.Code) Then
                                agregateDupeCodes.Add(item.Code)
                            Else
                                dupeCodes.Add(item.Code)
                            End If
                        End If
                    Else
                        If Not restrictedCodes.Contains(item.Code) Then restrictedCodes.Add(item.Code)
                    End If
                Next
            End If

            IncrementProgressBar()
            ' Any duplicate stops the transmit before anything is sent. ShowDuplicates lists the
            ' clashing entries and enables Notepad for export.
            If agregateDupeCodes.Count > 0 Then
                ShowDuplicates(agregateDupeCodes)
                UpdateStatus("Please correct duplicate codes before transmitting to the Keyless Entry System!", True)
                WriteSystemLog(String.Format(_transmitError, "There are duplicate codes that need to be resolved prior to transmitting"))
                Return
            End If
            IncrementProgressBar()
            ' The limit applies to the distinct candidate codes before restricted codes are
            ' removed: 2501 candidates stop here, 2500 continue.
            If dupeCodes.Count > 2500 Then
                UpdateStatus("You have exceeded the maximum number of codes (2500) allowed!", 1)
                UpdateStatus($"You are attempting to transmit {dupeCodes.Count} codes...", 1)
                UpdateStatus("Please correct before transmitting to the Keyless Entry System!", 1)
                WriteSystemLog(String.Format(_transmitError, dupeCodes.Count.ToString + " Exceeds the number of allowed codes. 2500 is the maximum codes that can be transmitted."))
                Return

            End If
            IncrementProgressBar()
            ' An empty candidate set means nothing would be sent and the dump check would have
            ' nothing to compare, so the run stops.
            If dupeCodes.Count = 0 Then
                UpdateStatus("There are no valid codes to transmit!", 1)
                UpdateStatus("Please make sure you have at least one valid code", True)
                WriteSystemLog(String.Format(_transmitError, "There are no valid codes to transmit! Please make sure you have at least one valid code"))
                Return
            End If

            UpdateStatus(String.Empty, True)
            UpdateStatus("Preparing codes for transmit...", 1)
            IncrementProgressBar()

            If restrictedCodes.Count > 0 Then
                If restrictedCodes.Count = 1 Then
                    UpdateStatus("1 Restricted code not being transmitted.", 1)
                Else
                    UpdateStatus($"{restrictedCodes.Count} Restricted codes not being transmitted.", 1)
                End If
            End If
            IncrementProgressBar()

            If _comHelp Is Nothing Then
                _comHelp = New ComHelper(_settings)
                ComHelper.WriteToLogFile("New Comhelper")
            End If

            UpdateStatus(String.Empty, True)
            'Remove restricted code from list of codes to transmit
            For Each restrict As String In restrictedCodes
                ' List.Remove deletes only the first match, which is enough because dupeCodes
                ' holds each code once.
                dupeCodes.Remove(restrict)
            Next

            ' Add First value to array to hold the total string of transmits to be sent to TELSAVIA
            Dim transmitList = GetCodes(dupeCodes)

            '==========================================
            'Start Transmission process. TELSAVIA should be in Code Add mode.
            '==========================================

            '48 HEX
            Try
                ' Each configuration command uses the same pattern. A reply of "failed" or
                ' "timedout" writes two status lines, shows the troubleshooting box, logs the
                ' event and returns. Any other reply counts as success. The inner Finally advances
                ' the bar even on the early return.
                message = _comHelp.TransmitToTELSAVIA(_comHelp.TcLengthCodeList, Constants.TransmitUsage.LengthCodeList, True)
                If message.Equals("failed") OrElse message.Equals("timedout") Then
                    UpdateStatus("Failed transmitting TcLengthCodeList to Keyless Entry System.", 1)
                    UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                    DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                    WriteSystemLog(String.Format(_transmitError, "Sending CodeList to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                    Return
                Else
                    UpdateStatus("Digits in Entry Code Set...", True)
                End If

            Finally
                IncrementProgressBar()
            End Try
            '46 HEX
            Try
                message = _comHelp.TransmitToTELSAVIA(_comHelp.TcReadyLiteTimeOut, Constants.TransmitUsage.ReadyLiteTimeOut, True)
                If message.Equals("failed") OrElse message.Equals("timedout") Then
                    UpdateStatus("Failed transmitting TcReadyLiteTimeOut to Keyless Entry System.", 1)
                    UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                    DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                    WriteSystemLog(String.Format(_transmitError, "Sending ReadyLite to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                    Return
                Else
                    UpdateStatus("Ready Light Time-Out Set...", True)
                End If

            Finally
                IncrementProgressBar()
            End Try
            '45 HEX
            Try

                message = _comHelp.TransmitToTELSAVIA(_comHelp.TcAttemptsBeforeDoorbell, Constants.TransmitUsage.AttemptsBeforeDoorbell, True)
                If message.Equals("failed") OrElse message.Equals("timedout") Then
                    UpdateStatus("Failed transmitting TcAttemptsBeforeDoorbell to Keyless Entry System.", 1)
                    UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                    DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                    WriteSystemLog(String.Format(_transmitError, "Sending Doorbell Attempts to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                    Return
                Else
                    UpdateStatus("Maximum Attempts Before Door Bell Rings Set...", True)
                End If

            Finally
                IncrementProgressBar()
            End Try
            '49 HEX
            Try
                message = _comHelp.TransmitToTELSAVIA(_comHelp.TcDoorStrikeRelay, Constants.TransmitUsage.DoorStrikeRelay, True)
                If message.Equals("failed") OrElse message.Equals("timedout") Then
                    UpdateStatus("Failed transmitting TcDoorStrikeRelay to Keyless Entry System.", 1)
                    UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                    DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                    WriteSystemLog(String.Format(_transmitError, "Sending DoorStrike data to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                    Return
                Else
                    UpdateStatus("Door Strike Relay Set...", True)
                End If
            Finally
                IncrementProgressBar()
            End Try
            ' AnnouncementBell 0 sends the relay-off command; any other value sends the relay-on
            ' command.
            Try
                '4F, 4D HEX

                If _settings.AnnouncementBell = 0 Then
                    '4D HEX
                    message = _comHelp.TransmitToTELSAVIA(_comHelp.TcAnnouncementRelayOff, Constants.TransmitUsage.AnnouncementRelayOff, True)
                    If message.Equals("failed") OrElse message.Equals("timedout") Then
                        UpdateStatus("Failed transmitting TcAnnouncementRelayOff to Keyless Entry System.", 1)
                        UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                        DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                        WriteSystemLog(String.Format(_transmitError, "Sending Announcement OFF to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                        Return
                    Else
                        UpdateStatus("Announcement Relay Set...", True)
                    End If
                Else
                    '4F HEX
                    message = _comHelp.TransmitToTELSAVIA(_comHelp.TcAnnouncementRelayOn, Constants.TransmitUsage.AnnouncementRelayOn, True)
                    If message.Equals("failed") OrElse message.Equals("timedout") Then
                        UpdateStatus("Failed transmitting TcAnnouncementRelayOn to Keyless Entry System.", 1)
                        UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                        DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                        WriteSystemLog(String.Format(_transmitError, "Sending Announcement ON to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                        Return
                    Else
                        UpdateStatus("TcAnnouncementRelayOn Set...", 1)
                    End If
                End If
            Finally
                IncrementProgressBar()
            End Try

            ' GuestDoorBell 1 sends both doorbell-off commands; any other value sends both
            ' doorbell-on commands. Both commands share one Try, so the pair counts as a single
            ' progress step.
            Try
                '41, 42 HEX
                If _settings.GuestDoorBell = 1 Then
                    '42 HEX
                    message = _comHelp.TransmitToTELSAVIA(_comHelp.TcDoorbellOff, Constants.TransmitUsage.DoorbellOff, True)
                    If message.Equals("failed") OrElse message.Equals("timedout") Then
                        UpdateStatus("Failed transmitting TcDoorbellOff to Keyless Entry System.", 1)
                        UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                        DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                        WriteSystemLog(String.Format(_transmitError, "Sending Doorbell OFF to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                        Return
                    Else
                        UpdateStatus("Door Bell Off Set...", True)
                    End If
                    '50 HEX
                    message = _comHelp.TransmitToTELSAVIA(_comHelp.TcDoorbellRelayOff, Constants.TransmitUsage.DoorbellRelayOff, True)
                    If message.Equals("failed") OrElse message.Equals("timedout") Then
                        UpdateStatus("Failed transmitting TcDoorbellRelayOff to Keyless Entry System.", 1)
                        UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                        DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                        WriteSystemLog(String.Format(_transmitError, "Sending Doorbell Relay OFF to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                        Return
                    Else
                        UpdateStatus("Door Bell Relay Off Set...", True)
                    End If
                Else

                    '41 HEX
                    message = _comHelp.TransmitToTELSAVIA(_comHelp.TcDoorbellOn, Constants.TransmitUsage.DoorbellOn, True)
                    If message.Equals("failed") OrElse message.Equals("timedout") Then
                        UpdateStatus("Failed transmitting TcDoorbellOn to Keyless Entry System.", 1)
                        UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                        DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                        WriteSystemLog(String.Format(_transmitError, "Sending Doorbell ON to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                        Return
                    Else
                        UpdateStatus("Door Bell On Set...", True)
                    End If
                    '52 HEX
                    message = _comHelp.TransmitToTELSAVIA(_comHelp.TcDoorbellRelayOn, Constants.TransmitUsage.DoorbellRelayOn, True)
                    If message.Equals("failed") OrElse message.Equals("timedout") Then
                        UpdateStatus("Failed transmitting TcDoorbellRelayOn to Keyless Entry System.", 1)
                        UpdateStatus("Please check COM and connections between the Computer and Relay.", 1)
                        DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay.", BtnTransmit.Text)
                        WriteSystemLog(String.Format(_transmitError, "Sending Doorbell Relay ON to Keyless Entry System. Please check COM and connections between the Computer and Relay."))
                        Return
                    Else
                        UpdateStatus("Door Bell Relay On Set...", True)
                    End If
                End If
            Finally
                IncrementProgressBar()
            End Try
            ' A short beep marks the start of code transmission; its reply is ignored.
            _comHelp.TransmitToTELSAVIA(_comHelp.TcBeepShort, Constants.TransmitUsage.BeepShort, True)
            '==========================================
            'Start transmitting codes to TELSAVIA
            '==========================================
            Dim codeToTransmit As String = String.Empty
            ' Count includes the accumulator. A count of 150 (149 codes) gives an interval of 50,
            ' so beeps come at codes 50 and 100 and again at the last code, 149. Counts above 900
            ' fall into Case Else.
            Dim beepInterval As Integer 'Beep after transmit.
            'The following determines how often we will generate a
            'short beep from TELSAVIA as we transmit codes.
            Select Case transmitList.Count
                Case 0 To 100
                    beepInterval = 25
                Case 101 To 200
                    beepInterval = 50
                Case 201 To 300
                    beepInterval = 75
                Case 301 To 400
                    beepInterval = 100
                Case 401 To 500
                    beepInterval = 125
                Case 501 To 600
                    beepInterval = 150
                Case 601 To 700
                    beepInterval = 175
                Case 701 To 800
                    beepInterval = 200
                Case 801 To 900
                    beepInterval = 225
                Case Else
                    beepInterval = 250
            End Select
            UpdateStatus("Transmitting codes to the Keyless Entry System...", 1)
            UpdateStatus(String.Empty, True)
            '48 HEX
            For i As Integer = 1 To transmitList.Count - 1
                Try
                    'Transmits each code to TELSAVIA
                    codeToTransmit = transmitList(i).CodeToTransmit
                    If Not codeToTransmit.Trim() = String.Empty Then
                        message = _comHelp.TransmitToTELSAVIA(codeToTransmit, Constants.TransmitUsage.CodeTransmit, False)
                        If message.Equals("failed") OrElse message.Equals("timedout") Then
                            UpdateStatus($"Code # {i} Failed", 1)
                            WriteSystemLog(String.Format(_transmitError, "Code To Transmit: " + $"Code # {i} Failed"))
                            Return
                        Else
                            'If we are at the interval count, transmit the beep.
                            If i = transmitList.Count - 1 OrElse
                               i Mod beepInterval = 0 Then
                                _comHelp.TransmitToTELSAVIA(_comHelp.TcBeepShort, Constants.TransmitUsage.BeepShort, True)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    UpdateStatus($"Code # {i} Failed: {ex.Message}", 1)
                End Try

                IncrementProgressBar()
            Next

            ' After the loop, codeToTransmit still holds the last non-empty command, which is sent
            ' once more with the third argument True.
            If Not codeToTransmit.Trim() = String.Empty Then
                message = _comHelp.TransmitToTELSAVIA(codeToTransmit, Constants.TransmitUsage.CodeTransmit, True)
                If message.Equals("failed") OrElse message.Equals("timedout") Then
                    UpdateStatus($"Code # {codeToTransmit} Failed", 1)
                    WriteSystemLog(String.Format(_transmitError, "Transmit to TELSAVIA: " + $"Code # {codeToTransmit} Failed"))
                    Return
                End If
            End If

            'We have completed transmit so now lets see what is in the TELSAVIA.
            Dim telsaviaCodes = New List(Of String)
            Dim codeString As String

            ' Second pass: sends every code again and lists each one with its name and source
            ' label. This is the second progress step per code counted when the bar was set up.
            For i As Integer = 1 To transmitList.Count - 1
                Try
                    'Transmits each code to TELSAVIA
                    codeToTransmit = transmitList(i).CodeToTransmit
                    If Not codeToTransmit.Trim() = String.Empty Then
                        message = _comHelp.TransmitToTELSAVIA(codeToTransmit, Constants.TransmitUsage.CodeTransmit, False)
                        If message.Equals("failed") OrElse message.Equals("timedout") Then
                            UpdateStatus($"Code # {i} Failed", 1)
                            WriteSystemLog(String.Format(_transmitError, "Transmit to TELSAVIA: " + $"Code # {codeToTransmit} Failed"))
                            Return
                        Else
                            codeString = $"{ transmitList(i).First} { transmitList(i).Last}".Trim
                            Dim database As String
                            If transmitList(i).Table = 1 Then
                                database = "Zalnevel"
                            Else
                                database = "TELSAVIA"
                            End If
                            UpdateStatus($"{vbTab}{transmitList(i).Code} - {codeString} - [{database}]", True)
                            'If we are at the interval count, transmit the beep.
                            If i = transmitList.Count - 1 OrElse
                               i Mod beepInterval = 0 Then
                                _comHelp.TransmitToTELSAVIA(_comHelp.TcBeepShort, Constants.TransmitUsage.BeepShort, True)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    UpdateStatus($"Code # {i} Failed: {ex.Message}", 1)
                End Try

                IncrementProgressBar()
            Next
            ' The code file is written only after both passes completed without a failure reply.
            CreateCodefile(transmitList)


            UpdateStatus(String.Empty, True)
            '4C HEX
            message = _comHelp.TransmitToTELSAVIA(_comHelp.TcCodeDump, Constants.TransmitUsage.CodeDump, True)
            ' A failed dump is reported and logged, but execution continues into the comparison
            ' below rather than returning here.
            If message.Equals("failed") OrElse message.Equals("timedout") Then
                UpdateStatus($"TcCodeDump Failed", 1)
                WriteSystemLog(String.Format(_transmitError, "Retreiving codes from TELSAVIA"))
                DisplayTroubleshootingInformation("Please check COM and connections between the Computer and Relay, and Relay and Keypad.", BtnTransmit.Text)
            End If
            IncrementProgressBar()

            'Validate code list against the list we transmitted.
            If message = transmitList(0).CodeToTransmit Then
                ' The dump passes only if it equals the accumulator string built by GetCodes, in
                ' the same order. Count - 1 excludes the accumulator. On success the code count is
                ' refreshed, SerialNumberCheck may give the device a new serial number, and the
                ' database records are rewritten for that serial number.
                UpdateStatus($"{transmitList.Count - 1} Codes were correctly sent to the TELSAVIA!", 1)
                UpdateStatus(String.Empty, True)
                WriteSystemLog(String.Format(_transmitSuccess, $"{transmitList.Count - 1} Codes were correctly sent to the TELSAVIA!"))
                '*** NumberofCodes ****
                _settings.NumberOfCodes = _comHelp.TransmitToTELSAVIA(_comHelp.TcNumberofCodes, Constants.TransmitUsage.NumberofCodes, True)
                SerialNumberCheck()
                ProcessTransmittedData(transmitList)
            Else
                ' Any difference, including a "failed" or "timedout" dump reply, lands here. No
                ' database records are changed.
                UpdateStatus("Codes DID NOT pass validity check!", 1)
                UpdateStatus(String.Empty, True)
                WriteSystemLog(String.Format(_transmitError, "Codes DID NOT pass validity check!"))
                DisplayTroubleshootingInformation($"Codes DID NOT pass validity check!{Environment.NewLine}Please check COM and connections and try again.", BtnTransmit.Text)
                Return
            End If
            IncrementProgressBar()
            _comHelp.TransmitToTELSAVIA(_comHelp.TcBeepShort, Constants.TransmitUsage.BeepShort, True)
        Catch ex As Exception
            ' Errors are both listed in the status box and shown in a message box. The Finally
            ' block closes the port if a helper exists, fills the bar, and shows Notepad only when
            ' there is status text to export.
            UpdateStatus(ex.Message, 1)
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If _comHelp IsNot Nothing Then
                _comHelp.CloseTELSAVIAPort()
            End If
            PbTransmit.Value = PbTransmit.Maximum
            BtnNotepad.Visible = LstStatus.Items.Count > 0
            BtnNotepad.Enabled = BtnNotepad.Visible
            ToggleButtons(True)
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the caller's list in place. For each entry in the list it prints every person and
    ''' additional item carrying that code. A code that appears three times sits in the list twice,
    ''' so its three items are printed in two groups.
    ''' </summary>
    Private Sub ShowDuplicates(ByVal dupeCodes As List(Of String))
        UpdateStatus($"{dupeCodes.Count} duplicate codes found!", 1)
        dupeCodes.Sort()
        UpdateStatus("--", True)
        For Each dupe As String In dupeCodes
            For Each person As BasicTELSAVIAItem In CodeLists.PersonCodes
                If dupe.Equals(person.Code) Then
                    UpdateStatus($"-- {person.Code} - {person.First} {person.Last} - {person.TableDisplay}", True)
                End If
            Next
            For Each additional As BasicTELSAVIAItem In CodeLists.AdditionalCodes
                If dupe.Equals(additional.Code) Then
                    UpdateStatus($"-- {additional.Code} - {additional.First} {additional.Last} - {additional.TableDisplay}", True)
                End If
            Next
            UpdateStatus("--", True)
        Next
        BtnNotepad.Visible = True
        BtnNotepad.Enabled = True
    End Sub

    ''' <summary>
    ''' Setting Value above Maximum throws ArgumentOutOfRangeException, so once the bar is full,
    ''' extra calls are ignored. Transmit relies on this when failure paths skip or repeat steps.
    ''' </summary>
    Private Sub IncrementProgressBar()
        If Not PbTransmit.Value = PbTransmit.Maximum Then
            PbTransmit.Value += 1
            PbTransmit.Refresh()
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Help is looked up by the owner form's name when this form has an owner, otherwise by this
    ''' form's own name.
    ''' </summary>
    Private Sub FrmTransmitHelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        Try
            If Owner Is Nothing Then
                TELSAVIASettings.LaunchHelpLink(Name)
            Else
                TELSAVIASettings.LaunchHelpLink(Owner.Name)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts an event-log row through a stored procedure and keeps the returned identity in
    ''' Constants.LogId. WriteExtraData later stores that ID, so on success the row linked to the
    ''' run is the success entry written just before ProcessTransmittedData.
    ''' </summary>
    Private Sub WriteSystemLog(ByVal message As String)
        Using dataLayer As New SqlDataAccessLayer()
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_EventLog_Insert_Identity"
            dataLayer.AddParameter("@Severity", 0)
            dataLayer.AddParameter("@EventType", 0)
            dataLayer.AddParameter("@Component", 29)
            dataLayer.AddParameter("@EventDate", Today.Date)
            dataLayer.AddParameter("@ZalnevelUserID", Constants.UserId.ToString())
            dataLayer.AddParameter("@Computer", Environment.MachineName)
            dataLayer.AddParameter("@EventMessage", message)
            dataLayer.AddParameter("@SchoolID", _settings.SchoolID.ToString())
            Constants.LogId = dataLayer.ExecuteScalarInt()
        End Using
    End Sub
    ''' <summary>
    ''' The order matters. The previous record ID must be read before the new record is written and
    ''' before old rows are deleted by that ID. New code rows need the ExtraDataID set by
    ''' WriteExtraData. An exception stops the remaining steps and appears in a message box.
    ''' </summary>
    Private Sub ProcessTransmittedData(ByRef telsavia As List(Of BasicTELSAVIAItem))
        Try
            GetOldRecordInformation()
            WriteExtraData()
            DeleteOldTransmittedRecords()
            StoreTransmittedTELSAVIACodes(telsavia)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one record keyed by SchoolID and device serial number, with the log ID as Data2. Its
    ''' returned identity goes into Constants.ExtraDataID for StoreTransmittedTELSAVIACodes.
    ''' </summary>
    Private Sub WriteExtraData()
        Using dataLayer As New SqlDataAccessLayer()
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_ExtrasData_TELSAVIA_Transmit"
            dataLayer.AddParameter("@ExtraID", 160)
            dataLayer.AddParameter("@RecordType", 0)
            dataLayer.AddParameter("@SchoolID", _settings.SchoolID.ToString())
            dataLayer.AddParameter("@KeyValue", _settings.SerialNumber)
            ' The "not configured" placeholder text is stored as an empty Data1 rather than as a
            ' real name.
            If _settings.FriendlyName = "FriendlyName is Not Configured" Then
                dataLayer.AddParameter("@Data1", "")
            Else
                dataLayer.AddParameter("@Data1", _settings.FriendlyName)
            End If
            dataLayer.AddParameter("@Data2", Constants.LogId)
            Constants.ExtraDataID = dataLayer.ExecuteScalarInt()
        End Using
    End Sub
    ''' <summary>
    ''' Finds the earlier record for this school and serial number so that its transmitted-code rows
    ''' can be deleted.
    ''' </summary>
    Private Sub GetOldRecordInformation()
        Using dataLayer As New SqlDataAccessLayer()
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_ExtrasData_TELSAVIA_GetExtraDataID"
            dataLayer.AddParameter("@SchoolID", _settings.SchoolID.ToString())
            dataLayer.AddParameter("@KeyValue", _settings.SerialNumber)
            Constants.OldExtraDataID = dataLayer.ExecuteScalarInt()
        End Using
    End Sub
    ''' <summary>
    ''' Deletes the code rows tied to the earlier record ID found by GetOldRecordInformation.
    ''' </summary>
    Private Sub DeleteOldTransmittedRecords()
        Using dataLayer As New SqlDataAccessLayer()

            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_Transmitted_DeleteOldTransmittedData"
            dataLayer.AddParameter("@ExtraDataID", $"{Constants.OldExtraDataID}")
            dataLayer.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Opens one connection per code row. Comparing a String with Nothing in VB treats Nothing as
    ''' empty, so items with a Nothing or empty Code are skipped. GetCodes sets only CodeToTransmit
    ''' on the accumulator at index 0.
    ''' </summary>
    Private Sub StoreTransmittedTELSAVIACodes(ByRef telsavia As List(Of BasicTELSAVIAItem))
        For Each item As BasicTELSAVIAItem In telsavia
            If item.Code <> Nothing Then
                Using dataLayer As New SqlDataAccessLayer()
                    dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
                    dataLayer.Query = "G_TELSAVIA_Transmitted_InsertRecord"
                    dataLayer.AddParameter("@ExtraDataID", $"{Constants.ExtraDataID}")
                    dataLayer.AddParameter("@RecordID", $"{item.ID}")
                    dataLayer.AddParameter("@TELSAVIACode", item.Code)
                    dataLayer.AddParameter("@RecordSource", $"{item.Table}")
                    dataLayer.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads the device serial number into the settings, then opens the friendly-name dialog on the
    ''' same settings object. A "timedout" reply stops before the dialog. The Finally block closes
    ''' the port whichever way the handler exits.
    ''' </summary>
    Private Sub BtnSetName_Click(sender As Object, e As EventArgs) Handles BtnSetName.Click
        Try
            LstStatus.Items.Clear()
            If Not _comHelp.OpenTELSAVIAPort Then
                UpdateStatus($"Set Name: Unable to open the Comport: {_comHelp.ComPort}", True)
                ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelp.ComPort}")
                Return
            End If

            If Not _comHelp.IsTELSAVIAPortOpen AndAlso Not _comHelp.OpenTELSAVIAPort Then
                MessageBox.Show($"Unable to open the Comport: {_comHelp.ComPort} {Environment.NewLine}Please Verify Connections from the Computer to the TELSAVIA.{Environment.NewLine}If Problems Persist {Constants.TechSupport}")
                ComHelper.WriteToLogFile($"Unable to open the Comport: {_comHelp.ComPort}")
                Return
            End If
            _settings.SerialNumber = _comHelp.TransmitToTELSAVIA(_comHelp.TcSerialNumber, Constants.TransmitUsage.SerialNumber, True)
            If _settings.SerialNumber = "timedout" Then
                MessageBox.Show($"Unable to communicate with the TELSAVIA on: {_comHelp.ComPort} {Environment.NewLine}Please Verify Connections from the Computer to the TELSAVIA.{Environment.NewLine}If Problems Persist {Constants.TechSupport}")
                ComHelper.WriteToLogFile($"Unable to communicate with the TELSAVIA: {_comHelp.ComPort}")
                Return
            End If
            ' A form shown with ShowDialog is hidden, not disposed, when it closes, so the Using
            ' block releases it.
            Using dialog = New FrmFriendlyName(_settings)
                dialog.ShowDialog(Me)
            End Using

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If _comHelp IsNot Nothing Then
                _comHelp.CloseTELSAVIAPort()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reads the serial number. If the reply is "hello" in any letter case, or empty, it generates
    ''' candidates until one is not contained in SchoolSN and writes it to the device. If the write
    ''' fails, the raw reply is kept. Every path stores the result in _settings.SerialNumber and
    ''' returns it.
    ''' </summary>
    Private Function SerialNumberCheck() As String
        Dim message As String = _comHelp.TransmitToTELSAVIA(_comHelp.TcSerialNumber, Constants.TransmitUsage.SerialNumber, True)
        If (message.ToLower() = "hello") Or String.IsNullOrEmpty(message) Then
            'generate new SN
            Dim NewSN As String = _comHelp.GenerateNewSN()
            Do While _settings.SchoolSN.Contains(NewSN)
                NewSN = _comHelp.GenerateNewSN()
            Loop
            'write new TELSAVIA SN
            Dim itWorked = _comHelp.WriteNewSN(NewSN)
            If itWorked Then
                _settings.SerialNumber = NewSN
            Else
                _settings.SerialNumber = message
            End If
        Else
            _settings.SerialNumber = message
        End If
        Return _settings.SerialNumber
    End Function
    ''' <summary>
    ''' Shows the three-step instructions that name the form's buttons in their intended order of
    ''' use.
    ''' </summary>
    Private Sub FrmTransmit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim instructionText As String
        instructionText = "1. Inquire to test the Serial Port - selected on the Options Screen" & Environment.NewLine &
    "2. Set Name to associate a friendly name with the TELSAVIA device - used in reporting" & Environment.NewLine &
    "3. Transmit to put your TELSAVIA codes on the device." & Environment.NewLine & Environment.NewLine
        lblInstructions.Text = instructionText
    End Sub

    ''' <summary>
    ''' Closes a port left open, such as the one the constructor opens when no handler has run.
    ''' </summary>
    Private Sub FrmTransmit_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If _comHelp.IsTELSAVIAPortOpen Then _comHelp.CloseTELSAVIAPort()
    End Sub
    ''' <summary>
    ''' ProcessErrorMessage rewrites only this method's ByVal copy of the text, so the caller's
    ''' string is unchanged. The browser opens only after the user dismisses the box.
    ''' </summary>
    Private Sub DisplayTroubleshootingInformation(ByVal errorText As String, ByVal buttonText As String)
        ProcessErrorMessage(errorText)
        MessageBox.Show(Me, errorText, buttonText, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Process.Start(_telsaviaSupportURL)
    End Sub

    ''' <summary>
    ''' ByRef lets the wrapped text replace the argument: the original message sits between a fixed
    ''' heading and a note that the browser will open.
    ''' </summary>
    Private Sub ProcessErrorMessage(ByRef errorMessage As String)
        errorMessage = "The following error was detected trying to transmit codes to the TELSAVIA Keypad." &
        Environment.NewLine &
        Environment.NewLine &
        $"{errorMessage}" &
        Environment.NewLine &
        Environment.NewLine &
        "Troubleshooting information to help resolve the problem can be found on our support page." &
        Environment.NewLine &
        Environment.NewLine &
        "We will now launch your browser to take you to the support site."
    End Sub

#End Region

End Class
