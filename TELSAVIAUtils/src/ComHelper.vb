' Drives the TELSAVIA device over a serial port. The transmit-code properties build command
' strings that start with an escape character, and some of them scale their arguments from the
' settings object. TransmitToTELSAVIA writes a command, waits for the DataReceived handler to set
' _exit, then reads until a "$" terminator and returns either the reply or one of the sentinels
' "failed" and "timedout". PingTELSAVIA and WriteNewSN are built on that exchange. After
' StartMonitoring sets _isMonitoring, DataReceived goes to ReadMonitor instead, which stores a
' typed code in EnteredCode and raises PropertyChanged. The flags _exit and _isMonitoring are
' shared between the caller's thread and the serial event thread, and shared helpers log to a file
' next to the executable.
Imports System.IO
Imports System.IO.Ports
Imports System.Text
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Implements the interface "INotifyPropertyChanged".
''' This class facilitates the 'Close' call.
''' </summary>
Public NotInheritable Class ComHelper : Implements IDisposable
    Implements INotifyPropertyChanged

#Region "Events & Declarations"
    ''' <summary>
    ''' Raised when the second ping attempt fails, when ReadMonitor hits an exception, and when a
    ''' pin changes while monitoring. The last two cases run on the serial event thread.
    ''' </summary>
    Public Event PingFailed()

    Public Event PropertyChanged As PropertyChangedEventHandler _
                                    Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Only ReadMonitor calls this, and it passes "ReadMonitor" as the property name, not
    ''' "EnteredCode", so subscribers must match on that string.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
#End Region

#Region "Properties & Declarations"

#Region "Declarations"
    ''' <summary>
    ''' Stays Nothing when the port name lacks "COM". WithEvents connects DataReceived,
    ''' ErrorReceived and PinChanged to the handlers below.
    ''' </summary>
    Private WithEvents _port As TELSAVIASerialPort
    Private _comPort As String
    Private ReadOnly _settings As TELSAVIASettings
    ''' <summary>
    ''' Every transmit code starts with this escape character (code 27), followed by a command
    ''' letter and any argument bytes.
    ''' </summary>
    Private Const LeadingChr As Char = Chr(27)
    ''' <summary>
    ''' Set by PortDataReceived when a reply arrives and by Dispose. TransmitToTELSAVIA clears it
    ''' before each send and spins until it is set or the timeout passes.
    ''' </summary>
    Private _exit As Boolean
    ''' <summary>
    ''' Holds the last code read by ReadMonitor, with every "O" removed.
    ''' </summary>
    Private _enteredCode As String
    Private _isMonitoring As Boolean
    ''' <summary>
    ''' Only PingTELSAVIA updates this, so it reflects the most recent ping rather than the current
    ''' port state.
    ''' </summary>
    Private _connected As Boolean
#End Region

    Public ReadOnly Property Connected As Boolean
        Get
            Return _connected
        End Get
    End Property

#Region "Transmit Codes"
    ''' <summary>
    ''' PingTELSAVIA sends this request as its probe for whether the device is present.
    ''' </summary>
    Public ReadOnly Property TcBuildDate() As String
        Get
            Return LeadingChr & "V"
        End Get
    End Property
    Public ReadOnly Property TcWriteSerialNumber() As String
        Get
            Return LeadingChr & "W"
        End Get
    End Property
    Public ReadOnly Property TcSerialNumber() As String
        Get
            Return LeadingChr & "Y"
        End Get
    End Property
    Public ReadOnly Property TcModelIDNumber() As String
        Get
            Return LeadingChr & "Z"
        End Get
    End Property
    Public ReadOnly Property TcNumberofCodes() As String
        Get
            Return LeadingChr & "N"
        End Get
    End Property
    Public ReadOnly Property TcBeepLong() As String
        Get
            Return $"{LeadingChr}B{Chr(20)}"
        End Get
    End Property
    Public ReadOnly Property TcBeepShort() As String
        Get
            Return $"{LeadingChr}B{Chr(2)}"
        End Get
    End Property
    Public ReadOnly Property TcCodeListStart() As String
        Get
            Return LeadingChr & "UC"
        End Get
    End Property
    Public ReadOnly Property TcCodeListAppend() As String
        Get
            Return LeadingChr & "UA"
        End Get
    End Property

    Public ReadOnly Property TcDoorbellOff As String
        Get
            Return $"{LeadingChr}G{Chr(0)}"
        End Get
    End Property
    Public ReadOnly Property TcDoorbellOn As String
        Get
            Return $"{LeadingChr}G{Chr(1)}"
        End Get
    End Property
    Public ReadOnly Property TcCodeDump() As String
        Get
            Return LeadingChr & "D"
        End Get
    End Property
    Public ReadOnly Property TcLengthCodeList() As String
        Get
            ' NumDigits is read from TELSAVIASettings itself, not from the instance passed to the
            ' constructor.
            Return $"{LeadingChr}L{Chr(TELSAVIASettings.NumDigits)}"
        End Get
    End Property
    ''' <summary>
    ''' Reads _settings, so it needs the constructor that takes settings. With the port-name
    ''' constructor _settings is Nothing and this getter throws.
    ''' </summary>
    Public ReadOnly Property TcReadyLiteTimeOut() As String
        Get
            Dim codeDelay As Integer
            ' Maps CodeEntryDelay 0 to 5 onto 30, 40, 50, 60, 70 and 100, and any other value onto
            ' 150. For example, a setting of 2 sends the bytes ESC, "T", 50.
            Select Case _settings.CodeEntryDelay
                Case 0
                    codeDelay = 30
                Case 1
                    codeDelay = 40
                Case 2
                    codeDelay = 50
                Case 3
                    codeDelay = 60
                Case 4
                    codeDelay = 70
                Case 5
                    codeDelay = 100
                Case Else
                    codeDelay = 150
            End Select

            Return $"{LeadingChr}T{Chr(codeDelay)}"

        End Get
    End Property
    Public ReadOnly Property TcAttemptsBeforeDoorbell() As String
        Get
            ' The byte sent is RingTheBell plus 2, so a setting of 1 sends 3.
            Return $"{LeadingChr}M{Chr(_settings.RingTheBell + 2)}"
        End Get
    End Property
    Public ReadOnly Property TcDoorStrikeRelay() As String
        Get
            Dim ON_DELAY As Integer
            Dim ON_TIME As Integer
            ' WaitFor picks the first argument byte: 0 to 6 give 0, 10, 20, 30, 40, 50 and 80, and
            ' anything else gives 100. UnlockDoorFor picks the second: 0 to 5 give 10, 20, 30, 40,
            ' 50 and 80, and anything else gives 100. So WaitFor 3 with UnlockDoorFor 5 sends ESC,
            ' "R1", 30, 80.
            Select Case _settings.WaitFor
                Case 0
                    ON_DELAY = 0
                Case 1
                    ON_DELAY = 10
                Case 2
                    ON_DELAY = 20
                Case 3
                    ON_DELAY = 30
                Case 4
                    ON_DELAY = 40
                Case 5
                    ON_DELAY = 50
                Case 6
                    ON_DELAY = 80
                Case Else
                    ON_DELAY = 100
            End Select
            Select Case _settings.UnlockDoorFor
                Case 0
                    ON_TIME = 10
                Case 1
                    ON_TIME = 20
                Case 2
                    ON_TIME = 30
                Case 3
                    ON_TIME = 40
                Case 4
                    ON_TIME = 50
                Case 5
                    ON_TIME = 80
                Case Else
                    ON_TIME = 100
            End Select
            Return $"{LeadingChr}R1{Chr(ON_DELAY)}{Chr(ON_TIME)}"
        End Get
    End Property
    Public ReadOnly Property TcAnnouncementRelayOff() As String
        Get
            Return $"{LeadingChr}R2{Chr(0)}{Chr(0)}"
        End Get
    End Property
    Public ReadOnly Property TcAnnouncementRelayOn() As String
        Get
            Dim numOfBeeps As Integer
            ' Values other than 6 and 7 follow (n + 1) × 10, so 0 gives 10 and 5 gives 60, while 6
            ' and 7 jump to 80 and 100. The second argument byte is always 5.
            If _settings.AnnouncementBell = 6 Then
                numOfBeeps = 80
            ElseIf _settings.AnnouncementBell = 7 Then
                numOfBeeps = 100
            Else
                numOfBeeps = (_settings.AnnouncementBell + 1) * 10
            End If
            Return $"{LeadingChr}R2{Chr(numOfBeeps)}{Chr(5)}"
        End Get
    End Property
    Public ReadOnly Property TcDoorbellRelayOff() As String
        Get
            Return $"{LeadingChr}R3{Chr(0)}{Chr(0)}"
        End Get
    End Property
    Public ReadOnly Property TcDoorbellRelayOn() As String
        Get
            Return $"{LeadingChr}R3{Chr(10)}{Chr(5)}"
        End Get
    End Property
#End Region

    Public ReadOnly Property IsMonitoring As Boolean
        Get
            Return _isMonitoring
        End Get
    End Property

    ''' <summary>
    ''' Clears the stored code. ReadMonitor replaces the code rather than appending to it on the
    ''' next complete entry.
    ''' </summary>
    Public Sub ResetEnteredCode()
        _enteredCode = String.Empty
    End Sub

    Public ReadOnly Property EnteredCode() As String
        Get
            Return _enteredCode
        End Get
    End Property

    Public ReadOnly Property ComPort() As String
        Get
            Return _comPort
        End Get
    End Property

    ''' <summary>
    ''' Each call builds a new list. OpenTELSAVIAPort checks it, so a port that has been unplugged fails
    ''' to open.
    ''' </summary>
    Public ReadOnly Property GetComports() As List(Of String)
        Get
            Dim portNames As New List(Of String)
            portNames.AddRange(TELSAVIASerialPort.GetPortNames())
            Return portNames
        End Get
    End Property
    ''' <summary>
    ''' Returns the same list as GetComports without needing an instance.
    ''' </summary>
    Public Shared Function GetAvailableComports() As List(Of String)
        Dim portNames As New List(Of String)
        portNames.AddRange(TELSAVIASerialPort.GetPortNames())
        Return portNames
    End Function
    Public ReadOnly Property IsTELSAVIAPortOpen() As Boolean
        Get
            If _port Is Nothing Then
                Return False
            Else
                Return _port.IsOpen
            End If
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns True when the port ends up closed or was already closed. It returns False, the
    ''' function's default value, when _port is Nothing, when Close throws, or when the port is
    ''' still open after Close; nothing is logged in that last case.
    ''' </summary>
    Public Function CloseTELSAVIAPort() As Boolean
        Try
            If _port IsNot Nothing Then
                If _port.IsOpen Then
                    _port.Close()
                    If Not _port.IsOpen Then
                        CloseTELSAVIAPort = True
                        WriteToLogFile("TELSAVIAPort is closed")
                    End If
                Else
                    CloseTELSAVIAPort = True
                    WriteToLogFile("TELSAVIAPort is closed")
                End If
            End If
        Catch ex As Exception
            CloseTELSAVIAPort = False
            WriteToLogFile("TELSAVIAPort is NOT closed")
            WriteToLogFile(ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Succeeds only if _comPort is among the port names the system reports right now and _port
    ''' exists. An already open port is closed and reopened. Exceptions thrown by Open are not
    ''' caught here; TransmitToTELSAVIA catches them and returns "failed".
    ''' </summary>
    Public Function OpenTELSAVIAPort() As Boolean
        If GetComports.Contains(_comPort) Then
            If _port IsNot Nothing Then
                If _port.IsOpen Then
                    _port.Close()
                End If
                _port.Open()
                If _port.IsOpen() Then
                    OpenTELSAVIAPort = True
                Else
                    OpenTELSAVIAPort = False
                End If
            Else 'TELSAVIA Port is nothing.
                OpenTELSAVIAPort = False
            End If
        Else 'The COM Port name is NOT in the collection.
            OpenTELSAVIAPort = False
        End If
    End Function

    ''' <summary>
    ''' "failed" and "timedout" are the sentinel strings from TransmitToTELSAVIA. PingFailed is raised
    ''' only after the second attempt also fails.
    ''' </summary>
    Public Function PingTELSAVIA() As Boolean
        'Ping the port to check if the TELSAVIA device is there.
        Dim response As String = TransmitToTELSAVIA(TcBuildDate, Constants.TransmitUsage.BuildDate)
        ' Any reply other than the two sentinels counts as the device being present, and the
        ' content of the reply is not checked.
        If response.Equals("failed") OrElse response.Equals("timedout") Then
            'TELSAVIA doesn't respond the 1st time the port is open.
            response = TransmitToTELSAVIA(TcBuildDate, Constants.TransmitUsage.BuildDate)
            If response.Equals("failed") OrElse response.Equals("timedout") Then
                _connected = False
                RaiseEvent PingFailed()
                Return False 'No port in use; No TELSAVIA Device.
            Else
                _connected = True
                Return True
            End If
        Else
            _connected = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Closing the port here means the next TransmitToTELSAVIA call reopens it, but StartMonitoring
    ''' does not reopen it.
    ''' </summary>
    Public Sub StopMonitoring()
        CloseTELSAVIAPort()
        _isMonitoring = False
    End Sub

    ''' <summary>
    ''' Only sets the flag. The port must already be open, for example through a TransmitToTELSAVIA
    ''' call, for any data to arrive.
    ''' </summary>
    Public Sub StartMonitoring()
        _isMonitoring = True
    End Sub

    ''' <summary>
    ''' Runs from the DataReceived handler on the serial port's event thread, so UI subscribers must
    ''' marshal. Text accumulates until it ends in "O", and an "S" discards what came before it.
    ''' For example, "12S" is dropped and a following "34O" yields "34", as does "12S34O" at once.
    ''' </summary>
    Private Sub ReadMonitor()

        Try
            Dim enteredCode As String = String.Empty
            ' Polls ReadExisting with no pause and no timeout, keeping the event thread busy until
            ' an "O" arrives or the read throws, for example after the port is closed.
            Do
                enteredCode = enteredCode & _port.ReadExisting()
                If enteredCode.Length > 0 Then
                    If enteredCode.Contains("S") Then
                        ' Keeps only the text after the last "S", so an "S" anywhere in the buffer
                        ' discards everything before it.
                        enteredCode = enteredCode.Substring(enteredCode.LastIndexOf("S") + 1)
                    End If
                    If enteredCode.Length > 0 AndAlso enteredCode.Substring(enteredCode.Length - 1, 1) = "O" Then
                        Exit Do
                    End If
                End If
            Loop
            ' Removes every "O", not just the final one, and trims surrounding whitespace.
            _enteredCode = enteredCode.Replace("O", "").Trim()
            NotifyPropertyChanged("ReadMonitor")

        Catch ex As Exception
            ' A read failure is reported as a lost device instead of being rethrown, and
            ' _enteredCode keeps its old value.
            RaiseEvent PingFailed()
        End Try

    End Sub

    ''' <summary>
    ''' Returns 15 seconds while timeout.log exists and is at most 48 hours old, and 5 otherwise.
    ''' For example, a file created 10 hours ago gives 15. A file older than 48 hours is deleted on
    ''' this call, so later calls return 5 until the file exists again.
    ''' </summary>
    Private Function GetTimeOut() As Integer
        Dim retVal As Integer = 5
        Try
            If File.Exists(Constants.TimeOutFile) Then
                Dim fi As New FileInfo(Constants.TimeOutFile)
                If Now.Subtract(fi.CreationTime).TotalHours > 48 Then
                    File.Delete(Constants.TimeOutFile)
                Else
                    retVal = 15
                End If
            End If
        Catch ex As Exception
            WriteToLogFile("** GetTimeOut() failed")
            retVal = 5
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' To send and receive between the PC and the TELSAVIA
    ''' </summary>
    Public Function TransmitToTELSAVIA(ByVal sendToTELSAVIA As String, ByVal usage As Constants.TransmitUsage, Optional ByVal useDelay As Boolean = True) As String

        Dim retValue As String = String.Empty
        ' Declared Static, so it keeps its value between calls on this instance; it is reset
        ' before each wait loop, so no stale time is used.
        Static startTime As Date
        Dim checkTime As Date
        Dim delay As Boolean
        Dim timeOutSeconds As Integer = GetTimeOut()
        WriteToLogFile("---- TransmitToTELSAVIA ----")
        WriteToLogFile("timeOutSeconds: " & timeOutSeconds)
        Try
            ' Opening here is best effort and its result is not checked; the IsOpen test below
            ' decides between sending and returning "failed".
            If Not _port.IsOpen Then
                WriteToLogFile("TransmitToTELSAVIA - OpenTELSAVIAPort()")
                OpenTELSAVIAPort()
            Else
                WriteToLogFile("TELSAVIAPort is open")
            End If

            WriteToLogFile("usage: " & Constants.GetEnumDescription(usage))
            WriteToLogFile("sendToTELSAVIA: " & sendToTELSAVIA)
            ' Cleared before sending so that a flag left over from an earlier reply or event does
            ' not end the wait immediately.
            _exit = False
            If _port.IsOpen Then
                ' WriteLine appends the port's NewLine text to the command.
                _port.WriteLine(sendToTELSAVIA)
                startTime = Now
                ' Busy-waits without sleeping for PortDataReceived to set _exit. While monitoring
                ' is on, that handler calls ReadMonitor instead, so this wait runs to the timeout
                ' and the call returns "timedout".
                Do While Not _exit
                    checkTime = Now
                    Dim elapsedTime As TimeSpan = checkTime.Subtract(startTime)
                    If elapsedTime.Seconds >= timeOutSeconds Then
                        WriteToLogFile("Timed Out: " & timeOutSeconds)
                        _exit = True
                        delay = True
                        Exit Do
                    End If
                Loop

                If Not delay Then
                    'Check for data returned from the TELSAVIA device.
                    Dim checkResp As String = String.Empty
                    ' Only a code dump gets 5 extra seconds, and only for the read phase, so with
                    ' the default of 5 it waits up to 10. The first wait is not extended.
                    Select Case usage
                        Case Constants.TransmitUsage.CodeDump
                            timeOutSeconds += 5
                            WriteToLogFile("timeOutSeconds increased: " & timeOutSeconds)
                    End Select

                    startTime = Now
                    Do
                        ' Accumulates reads until the untrimmed text ends with "$". If the reply's
                        ' last character is anything else, such as trailing whitespace, the loop
                        ' keeps running until the timeout.
                        checkResp &= _port.ReadExisting()
                        If checkResp.Trim().Length > 0 Then
                            If checkResp.Substring(checkResp.Length - 1, 1) = "$" Then
                                Exit Do
                            End If
                        End If
                        checkTime = Now
                        Dim elapsedTime As TimeSpan = checkTime.Subtract(startTime)
                        If elapsedTime.Seconds >= timeOutSeconds Then
                            WriteToLogFile("Timed Out: " & timeOutSeconds)
                            delay = True
                            Exit Do
                        End If
                    Loop
                    'Trim to cut out the response character $ or S and continue processing with the string.
                    'Return the retValue
                    WriteToLogFile("output: " & checkResp)

                    ' Drops the "$" terminator. A reply cut off by the timeout, or an empty or
                    ' whitespace-only one, becomes "timedout" or "failed".
                    If checkResp.Trim().Length > 0 AndAlso Not delay Then
                        ' For example, a reply of "V1.2$" becomes "V1.2".
                        retValue = checkResp.Substring(0, checkResp.Length - 1)
                    Else
                        If delay Then
                            retValue = "timedout"
                        Else
                            retValue = "failed"
                        End If
                    End If

                Else
                    retValue = "timedout"
                End If

                WriteToLogFile("retValue: " & retValue)

            Else
                retValue = "failed"
            End If

        Catch ex As IO.IOException
            ' An I/O error returns "failed", and so does any other exception, such as a port that
            ' was never created or is in use.
            WriteToLogFile("IO.IOException: " & ex.ToString())
            retValue = "failed"
        Catch ex As Exception
            WriteToLogFile("Exception: " & ex.ToString())
            retValue = "failed"
        Finally

        End Try

        ' Trim removes any leading or trailing whitespace left in the reply once "$" is cut off.
        Return retValue.Trim()

    End Function
#End Region

    Public Sub New(ByVal port As String)
        CreateNew(port)
    End Sub

    ''' <summary>
    ''' Both constructors end here. The serial settings below are applied before any open, because
    ''' opening happens only in OpenTELSAVIAPort.
    ''' </summary>
    Private Sub CreateNew(ByVal port As String)
        _comPort = port
        ' The match is case-sensitive. Any other name leaves _port Nothing, and OpenTELSAVIAPort then
        ' returns False.
        If _comPort.Contains("COM") Then
            _port = New TELSAVIASerialPort(_comPort)
            WriteToLogFile("New TELSAVIASerialPort created")

            ' Both timeouts are in milliseconds.
            _port.ReadTimeout = 5000
            _port.WriteTimeout = 5000

            ' Framing is 9600 baud, 8 data bits, no parity and one stop bit with ASCII text, using
            ' both RTS and XOn/XOff flow control with DTR raised.
            With _port
                .BaudRate = 9600
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
                .Encoding = System.Text.Encoding.ASCII
                .Handshake = IO.Ports.Handshake.RequestToSendXOnXOff
                .DtrEnable = True
            End With
        End If
    End Sub

    ''' <summary>
    ''' This is the only constructor that sets _settings, which the settings-based transmit codes
    ''' need. The port name comes from settings.SerialPort.
    ''' </summary>
    Public Sub New(ByVal settings As TELSAVIASettings)
        _settings = settings
        CreateNew(_settings.SerialPort)
    End Sub

#Region " IDisposable Support "
    Private _disposedValue As Boolean
    ''' <summary>
    ''' Setting _exit ends a waiting TransmitToTELSAVIA loop. Clearing _isMonitoring stops late
    ''' DataReceived events from reading.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        ' _disposedValue is set even when disposing is False, so any later Dispose call does
        ' nothing.
        If Not _disposedValue Then
            If disposing Then
                If _port IsNot Nothing Then
                    _exit = True
                    _isMonitoring = False
                    CloseTELSAVIAPort()
                    _port.Dispose()
                End If
                _comPort = Nothing
            End If
        End If
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

#Region "TELSAVIA Port Events"
    ''' <summary>
    ''' While monitoring, this reads keypad input. Otherwise it only signals TransmitToTELSAVIA that a
    ''' reply has started.
    ''' </summary>
    Private Sub PortDataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles _port.DataReceived
        If _isMonitoring Then
            ReadMonitor()
        Else
            _exit = True
        End If

    End Sub

    Private Sub _port_ErrorReceived(sender As Object, e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles _port.ErrorReceived
        ' Runs on the serial event thread and blocks it until the message box is dismissed.
        MessageBox.Show(e.ToString(), e.EventType.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As IO.Ports.SerialPinChangedEventArgs) Handles _port.PinChanged
        ' Any pin change while monitoring is treated as a lost connection: PingFailed is raised
        ' and StopMonitoring closes the port. Pin changes outside monitoring are ignored.
        If _isMonitoring Then
            RaiseEvent PingFailed()
            StopMonitoring()
        End If
    End Sub
#End Region

#Region "Transmit to TELSAVIA"
    ''' <summary>
    ''' Writes newSN after the write code, then reads the serial number back; while it differs, it
    ''' rewrites up to 3 more times, and a final readback decides the result. When no readback
    ''' matches, that is 4 writes and 5 reads, each with its own timeout.
    ''' </summary>
    Public Function WriteNewSN(ByVal newSN As String) As Boolean
        TransmitToTELSAVIA(TcWriteSerialNumber & newSN, Constants.TransmitUsage.SerialNumber)
        Dim retryCnt As Integer
        Do Until newSN = TransmitToTELSAVIA(TcSerialNumber, Constants.TransmitUsage.SerialNumber) Or retryCnt >= 3
            TransmitToTELSAVIA(TcWriteSerialNumber & newSN, Constants.TransmitUsage.SerialNumber)
            retryCnt += 1
        Loop

        ' This readback is separate from the loop's, so a match seen in the loop is checked once
        ' more.
        If newSN = TransmitToTELSAVIA(TcSerialNumber, Constants.TransmitUsage.SerialNumber) Then
            WriteNewSN = True
        Else
            WriteNewSN = False
        End If
    End Function

#End Region

    Public Function GenerateNewSN() As String
        ' Takes the first 6 characters of the GUID text, which are hexadecimal digits such as
        ' "3f2a9c".
        Return Guid.NewGuid().ToString().Substring(0, 6)
    End Function

    ''' <summary>
    ''' Logging is on only while logfile.log already exists and is at most 48 hours old. An older
    ''' file is deleted, and since WriteToLogFile never creates the file, logging then stays off
    ''' until the file exists again.
    ''' </summary>
    Private Shared Function WriteLog() As Boolean
        Dim retVal As Boolean = False
        Try
            If System.IO.File.Exists(Constants.LogFile) Then
                Dim fi As New FileInfo(Constants.LogFile)
                If Now.Subtract(fi.CreationTime).TotalHours > 48 Then
                    File.Delete(Constants.LogFile)
                Else
                    retVal = True
                End If
            End If

        Catch
            retVal = False
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Shared, so every instance and the serial event threads write through it. Each entry starts
    ''' on a new line with the current time, and blank text writes only a line break.
    ''' </summary>
    Public Shared Sub WriteToLogFile(ByVal text As String)
        If WriteLog() Then
            Try
                If text.Trim().Length > 0 Then
                    My.Computer.FileSystem.WriteAllText(Constants.LogFile, $"{Environment.NewLine}{Now}: {text}", True)
                Else
                    My.Computer.FileSystem.WriteAllText(Constants.LogFile, Environment.NewLine, True)
                End If

            Catch ex As Exception
                ' A write failure shows a message box on the calling thread, which may be the
                ' serial event thread.
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

End Class
