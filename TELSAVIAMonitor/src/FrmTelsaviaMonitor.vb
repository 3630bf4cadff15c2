' Shows a monitoring window that listens on a serial port named on the command line and logs each
' code entered on the device, with its description from a codes file beside the executable. The
' constructor checks the command line. Load then reads the codes file into a dictionary and clicks
' Start, which builds a ComHelper for the port and begins monitoring. ComHelper events may arrive
' off the UI thread, so every log line goes through UpdateStatus, which moves itself onto the
' form's thread. Two custom window messages cover the window with a lock splash and later remove
' it.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports TELSAVIA.Utils

Public NotInheritable Class FrmTelsaviaMonitor

    ''' <summary>
    ''' Set by the constructor when the command line is rejected; Load checks it first and closes
    ''' the form.
    ''' </summary>
    Private _closeOnError As Boolean

    ''' <summary>
    ''' Port name taken from the first argument after the executable path; a new ComHelper is built
    ''' from it on every Start.
    ''' </summary>
    Private _comPort As String
    ''' <summary>
    ''' Maps each code to its description; rebuilt from scratch by ReadCodesFile and looked up
    ''' whenever the helper reports an entered code.
    ''' </summary>
    Dim _codesDictionary As Dictionary(Of String, String)
    Private _monitoring As Boolean
    Private WithEvents _comHelper As ComHelper
    ''' <summary>
    ''' Guards LockExtra so a repeated lock message does not open a second splash.
    ''' </summary>
    Dim isLocked As Boolean
    Dim maxSize As New Size
    Dim lockScreen As LockScreenHelper.LockSplash = Nothing
    Dim _formLoop As LockScreenHelper.FormIterate

    ''' <summary>
    ''' When the form has an owner, the help link is chosen by the owner's name rather than this
    ''' form's.
    ''' </summary>
    Private Sub FrmTelsaviaMonitor_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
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

    Private Sub FrmTelsaviaMonitor_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The constructor only records the failure; the form closes here once it loads.
        If _closeOnError Then
            Close()
        Else
            ReadCodesFile()
            BtnStart.PerformClick()
            HelpButton = True
        End If
    End Sub

    Private Sub ReadCodesFile()
        _codesDictionary = New Dictionary(Of String, String)
        Dim lineCount As Integer
        ' No separator is inserted between the directory and FILE_NAME, so the path depends on
        ' FILE_NAME beginning with one, as "\monitor.txt" does in the Notepad handler.
        If File.Exists(My.Application.Info.DirectoryPath & Constants.FILE_NAME) Then
            UpdateStatus("Codes file found...")
            Try
                Dim contents = String.Empty
                Dim keyName = String.Empty
                Dim valueName = String.Empty
                Using sr As New StreamReader(My.Application.Info.DirectoryPath & Constants.FILE_NAME)
                    While sr.EndOfStream = False
                        contents = sr.ReadLine
                        ' Only the first line may be a creation-date header; if it does not parse
                        ' as a date, it is handled as an ordinary code line.
                        If lineCount = 0 Then
                            If IsDate(contents) Then
                                UpdateStatus("Loading Codes file created on - " & contents)
                            Else
                                If contents.Contains(Constants.SEPERATOR) Then
                                    keyName = contents.Substring(0, contents.IndexOf(Constants.SEPERATOR))
                                    valueName = contents.Substring(keyName.Length + 1, contents.Length - (keyName.Length + 1))
                                    If valueName.Contains(Constants.SEPERATOR) Then
                                        MessageBox.Show("True")
                                    End If
                                    _codesDictionary.Add(keyName, valueName)
                                End If
                            End If
                        Else
                            ' Splits at the first separator: "12" & SEPERATOR & "Door" gives key "12"
                            ' and value "Door". Lines without the separator are skipped.
                            If contents.Contains(Constants.SEPERATOR) Then
                                keyName = contents.Substring(0, contents.IndexOf(Constants.SEPERATOR))
                                valueName = contents.Substring(keyName.Length + 1, contents.Length - (keyName.Length + 1))
                                If valueName.Contains(Constants.SEPERATOR) Then
                                    MessageBox.Show("True")
                                End If
                                ' A key already in the dictionary makes Add throw, which ends the
                                ' read at that line and reports it below; codes added before it
                                ' stay loaded.
                                _codesDictionary.Add(keyName, valueName)
                            End If
                        End If

                        lineCount += 1
                    End While
                End Using
                If _codesDictionary.Count = 1 Then
                    UpdateStatus("1 record loaded...")
                Else
                    UpdateStatus(_codesDictionary.Count & " records loaded...")
                End If
            Catch ex As Exception
                UpdateStatus("Error reading Codes file, line " & lineCount + 1)
            End Try
        Else
            UpdateStatus("Codes file not found!")
            UpdateStatus("Codes need to be retransmitted!")
            ' With no codes file, the Clear, Notepad and Start buttons are disabled, and nothing
            ' in this form enables them again.
            BtnClear.Enabled = false
            BtnNotepad.Enabled = false
            BtnStart.Enabled = false
        End If
    End Sub

    Private Sub CommandLineError()
        MessageBox.Show(Me, "This program is intended to be launched from TELSAVIA.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        _closeOnError = True
    End Sub

    Public Sub New()

        InitializeComponent()

        Dim args As String() = Environment.GetCommandLineArgs()
        ' args(0) is the executable path, so exactly two more arguments are expected: the port and
        ' a value checked through SimpleEncrypt.
        If args.Length <> 3 Then
            CommandLineError()
        Else
            If SimpleEncrypt(args(2)) <> "2y75Pe6GNN" Then
                CommandLineError()
            Else
                _comPort = args(1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shifts each character by 100. Code points below 128 go up (for example "A", 65, becomes 165)
    ''' and those above 128 go down. The string is rebuilt one index at a time, so its length never
    ''' changes.
    ''' </summary>
    Function SimpleEncrypt(ByVal TheText As String) As String
        Dim LetterNum As String = Nothing
        Dim TextX As Integer = 0
        Dim TextLength As Integer = TheText.Length
        For TextX = 1 To TextLength Step 1
            If Convert.ToInt32(TheText(TextX - 1)) < 128 Then
                LetterNum = Convert.ToString(Convert.ToInt32(TheText(TextX - 1)) + 100)
            ElseIf Convert.ToInt32(TheText(TextX - 1)) > 128 Then
                LetterNum = Convert.ToString(Convert.ToInt32(TheText(TextX - 1)) - 100)
            End If
            ' ChrW turns the numeric string back into the shifted character, which replaces the
            ' original at the same index.
            TheText = TheText.Remove(TextX - 1, 1).Insert(TextX - 1, ChrW(LetterNum))
        Next
        Return TheText
    End Function

    Private Sub FrmTelsaviaMonitor_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.BringToFront()
        Me.UpdateZOrder()
        Activate()
    End Sub

    Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
        Close()
    End Sub

    Private Sub BtnNotepad_Click(sender As Object, e As EventArgs) Handles BtnNotepad.Click
        ' The file is overwritten on every click (append is False) with the current list, one
        ' entry per line.
        Dim fileName As String = My.Application.Info.DirectoryPath & "\monitor.txt"
        Dim s As New StringBuilder()
        For Each item As String In LstMonitor.Items
            s.AppendLine(item)
        Next
        My.Computer.FileSystem.WriteAllText(fileName, s.ToString(), False)

        ' UseShellExecute opens the text file with the application the shell associates with it;
        ' ErrorDialog shows the system error dialog if that fails.
        Dim startInfo = New ProcessStartInfo With {
            .FileName = fileName,
            .WindowStyle = ProcessWindowStyle.Normal,
            .UseShellExecute = True,
            .ErrorDialog = True
        }
        Process.Start(startInfo)
    End Sub

    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        LstMonitor.Items.Clear()
    End Sub

    Private Sub UpdateStatus(ByVal text As String)
        ' A call from another thread is re-run on the form's thread through Invoke, and the
        ' original call then returns.
        If InvokeRequired Then
            Invoke(New UpdateStatusDelegate(AddressOf UpdateStatus), New Object() {[text]})
            Return
        End If

        Dim cnt As Integer
        ' Each pass replaces pairs of spaces, so a run of four spaces becomes two and then one;
        ' the counter caps the loop at 26 passes.
        While True
            If text.Contains("  ") Then
                text = text.Replace("  ", " ")
            Else
                Exit While
            End If
            If cnt = 25 Then
                Exit While
            End If
            cnt += 1
        End While

        ' An empty string adds a blank line with no timestamp, which separates blocks of messages.
        If text.Length > 0 Then
            LstMonitor.Items.Add(String.Format("{0}: {1}", Now.ToLongTimeString(), [text]))
        Else
            LstMonitor.Items.Add(String.Empty)
        End If

        ' Scrolls to the newest entry; DoEvents lets the list repaint while a long caller, such as
        ' the file read, is still running.
        LstMonitor.TopIndex = LstMonitor.Items.Count - 1
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles BtnStart.Click
        Try
            Cursor = Cursors.WaitCursor
            ' _monitoring decides whether this click starts or stops. The button shows Stop before
            ' the port is opened and is put back if opening fails.
            If Not _monitoring Then
                BtnStart.Text = "Stop"
                BtnStart.Image = My.Resources.RedDelete24
                ' A fresh helper is created for each start, and WithEvents binds PingFailed and
                ' PropertyChanged to the new instance.
                _comHelper = New ComHelper(_comPort)

                If Not OpenPort() Then
                    ResetStartButton()
                    Return
                End If

                UpdateStatus(String.Empty)
                UpdateStatus("Begin Monitoring Codes")
                UpdateStatus(String.Empty)
                _comHelper.StartMonitoring()
                _monitoring = True
            Else
                ResetStartButton()
                _monitoring = False
                UpdateStatus(String.Empty)
                UpdateStatus("Stopped Monitoring Codes")
                _comHelper.StopMonitoring()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Restores only the label and image; callers set _monitoring themselves.
    ''' </summary>
    Private Sub ResetStartButton()
        If InvokeRequired Then
            Invoke(New ResetStartButtonDelegate(AddressOf ResetStartButton))
            Return
        End If
        BtnStart.Text = "Start"
        BtnStart.Image = My.Resources.GreenCheckmark_24
    End Sub

    ''' <summary>
    ''' Returns False both when the helper reports failure and when it throws; in either case the
    ''' message is logged and shown in a dialog.
    ''' </summary>
    Private Function OpenPort() As Boolean
        Try
            If _comHelper.OpenTELSAVIAPort() Then
                OpenPort = True
            Else
                UpdateStatus("Unable to open Communication Port")
                MessageBox.Show(Me, "Unable to open Communication Port!", "TELSAVIA Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                OpenPort = False
            End If
        Catch ex As Exception
            UpdateStatus(ex.Message)
            MessageBox.Show(Me, ex.Message, "TELSAVIA Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            OpenPort = False
        End Try
    End Function

    Private Sub _comHelper_PingFailed() Handles _comHelper.PingFailed
        ' Reported only while the helper still says it is monitoring. Clearing _monitoring makes
        ' the next Start click build a new helper instead of stopping.
        If _comHelper.IsMonitoring Then
            UpdateStatus("TELSAVIA device was not found, please check connections")
            _monitoring = False
            ResetStartButton()
        End If
    End Sub

    Private Sub _comHelper_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _comHelper.PropertyChanged
        ' Runs for any property change, but only a non-empty EnteredCode is logged, either with
        ' its description or as invalid.
        If _comHelper.EnteredCode.Length > 0 Then
            If _codesDictionary.ContainsKey(_comHelper.EnteredCode) Then
                UpdateStatus(String.Format("{0} - {1}", _comHelper.EnteredCode, _codesDictionary.Item(_comHelper.EnteredCode)))
            Else
                UpdateStatus(String.Format("{0} - Invalid Code Entered", _comHelper.EnteredCode))
            End If
        End If
        ' Clearing the code after each event keeps the same entry from being logged again on a
        ' later property change.
        _comHelper.ResetEnteredCode()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Both custom messages are handled here and return without reaching MyBase.WndProc.
        Const WM_LOCK = &H8250L
        Const WM_UNLOCK = &H87B0L
        If m.Msg = WM_LOCK Then
            ' Created on the first lock and reused afterwards, so the unlock branch can restore
            ' the positions it saved.
            If _formLoop Is Nothing Then _formLoop = New LockScreenHelper.FormIterate(Name)
            maxSize = _formLoop.RepositionOpenForms()
            ' LockExtra shows the splash modally, so this call does not return until the splash is
            ' closed, as an unlock message does.
            Invoke(New MethodInvoker(AddressOf LockExtra))
            Return
        ElseIf m.Msg = WM_UNLOCK Then
            ' The splash is closed and disposed only if one is showing; form positions are
            ' restored whenever a lock has created _formLoop.
            If Not lockScreen Is Nothing Then
                lockScreen.Close()
                lockScreen.Dispose()
                lockScreen = Nothing
                isLocked = False
            End If
            If _formLoop IsNot Nothing Then _formLoop.RestoreOpenFormPositions()
            Return
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub LockExtra()
        ' A second lock message while the splash is up is ignored.
        If Not isLocked Then
            isLocked = True
            lockScreen = New LockScreenHelper.LockSplash(Me, maxSize)
            lockScreen.ShowDialog(Me)
        End If
    End Sub


    ''' <summary>
    ''' Signatures used with Invoke when UpdateStatus and ResetStartButton are called from another
    ''' thread.
    ''' </summary>
    Private Delegate Sub UpdateStatusDelegate(ByVal text As String)
    Private Delegate Sub ResetStartButtonDelegate()

End Class
