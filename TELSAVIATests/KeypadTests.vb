Imports System.ComponentModel
Imports System.IO
Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' Set Name, Inquire, Transmit and Notepad against the keypad stand-in, and the rules of
''' ComHelper and of the transmit's stops.
''' </summary>
Public Class KeypadTests
    ''' <summary>
    ''' Copies the status box into a list so it can be compared after the form changes.
    ''' </summary>
    Private Shared Function Status(f As FrmTransmit) As List(Of String)
        Return f.LstStatus.Items.Cast(Of String).ToList()
    End Function

    <Fact>
    Public Sub TransmitCodesAreBuiltFromTheSettings()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim settings As New TELSAVIASettings(1) With {.CodeEntryDelay = 3, .RingTheBell = 0, .WaitFor = 2, .UnlockDoorFor = 1, .AnnouncementBell = 6}
                       ' The helper is built on this settings object. The second round of asserts
                       ' changes the settings after construction and the commands follow, so each
                       ' Tc property reads the current values on every access.
                       Dim helper As New ComHelper(settings)
                       Dim esc = Chr(27)
                       ' Each command is the escape character, a letter and bytes taken from a
                       ' setting: CodeEntryDelay 3 gives byte 60 here, and 8 gives 150 below.
                       Assert.Equal(esc & "T" & Chr(60), helper.TcReadyLiteTimeOut)
                       Assert.Equal(esc & "M" & Chr(2), helper.TcAttemptsBeforeDoorbell)
                       ' UnlockDoorFor 1 puts byte 20 twice after "R1", and -1 puts byte 100
                       ' twice.
                       Assert.Equal(esc & "R1" & Chr(20) & Chr(20), helper.TcDoorStrikeRelay)
                       ' AnnouncementBell 6 gives byte 80 and 2 gives 30, while the trailing byte
                       ' 5 stays the same.
                       Assert.Equal(esc & "R2" & Chr(80) & Chr(5), helper.TcAnnouncementRelayOn)
                       settings.CodeEntryDelay = 8 : settings.WaitFor = 7 : settings.UnlockDoorFor = -1 : settings.AnnouncementBell = 2
                       Assert.Equal(esc & "T" & Chr(150), helper.TcReadyLiteTimeOut)
                       Assert.Equal(esc & "R1" & Chr(100) & Chr(100), helper.TcDoorStrikeRelay)
                       Assert.Equal(esc & "R2" & Chr(30) & Chr(5), helper.TcAnnouncementRelayOn)
                       ' NumDigits is Shared, set on the class rather than on this settings
                       ' object, and the helper still picks it up.
                       TELSAVIASettings.NumDigits = 5
                       Assert.Equal(esc & "L" & Chr(5), helper.TcLengthCodeList)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AReplyEndsAtTheDollarAndSilenceTimesOut()
        Ui.Run(Sub()
                   ' Only the pseudo-terminal pair is made, so this test plays the keypad by
                   ' writing to the far end itself.
                   Using pair As New Keypad(withKeypad:=False)
                       ' A one-byte buffer, with Flush after each write, sends the bytes to the
                       ' port as they are written.
                       Using helper As New ComHelper(Keypad.Port), keypadEnd As New FileStream(Keypad.FarEnd, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
                           Assert.True(helper.OpenTELSAVIAPort())
                           Dim started = Date.Now
                           ' Nothing answers, so the call returns "timedout", and the elapsed time
                           ' pins the wait to between 4.5 and 8 seconds.
                           Assert.Equal("timedout", helper.TransmitToTELSAVIA(helper.TcBuildDate, TransmitUsage.BuildDate))
                           Assert.InRange((Date.Now - started).TotalSeconds, 4.5, 8)
                           ' The reply is written in two pieces 300 ms apart while the call below
                           ' is already waiting, so the helper must keep reading until the "$".
                           Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                                      Threading.Thread.Sleep(300)
                                                                      keypadEnd.Write({AscW("0"c), AscW("7"c)}, 0, 2) : keypadEnd.Flush()
                                                                      Threading.Thread.Sleep(300)
                                                                      keypadEnd.Write({AscW("4"c), AscW("$"c)}, 0, 2) : keypadEnd.Flush()
                                                                  End Sub)
                           ' "07" and "4$" come back joined as "074": the pieces are concatenated
                           ' and the closing "$" is dropped.
                           Assert.Equal("074", helper.TransmitToTELSAVIA(helper.TcBuildDate, TransmitUsage.BuildDate))
                           ' A reply that is still coming without its "$" when the time is up is no reply.
                           Dim trickle = Threading.Tasks.Task.Run(Sub()
                                                                      ' Ten bytes 700 ms apart keep data arriving for
                                                                      ' about 7 seconds, past the timeout measured above,
                                                                      ' so incoming data does not extend the wait.
                                                                      For n = 1 To 10
                                                                          Threading.Thread.Sleep(700)
                                                                          keypadEnd.WriteByte(AscW("0"c)) : keypadEnd.Flush()
                                                                      Next
                                                                  End Sub)
                           Assert.Equal("timedout", helper.TransmitToTELSAVIA(helper.TcBuildDate, TransmitUsage.BuildDate))
                           ' Waiting for the writer keeps it from writing to the far end after the
                           ' Using block has closed it.
                           trickle.Wait()
                       End Using
                   End Using
                   ' A port that is not there, or a name that makes no port, finds no keypad.
                   For Each port In {"/dev/ttyS_COM8", "None Selected"}
                       ' "/dev/ttyS_COM8" has no pty behind it and "None Selected" is no device,
                       ' so opening fails. The call then answers "failed" rather than "timedout",
                       ' and the ping returns False.
                       Using helper As New ComHelper(port)
                           Assert.Equal("failed", helper.TransmitToTELSAVIA(helper.TcBuildDate, TransmitUsage.BuildDate))
                           Assert.False(helper.PingTELSAVIA())
                       End Using
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub InquireShowsTheKeypadAndWritesAFreshKeypadASerialNumber()
        Ui.Run(Sub()
                   Using database As New Database, keypad As New Keypad
                       Dim settings = SettingsWithPort()
                       Using f As New FrmTransmit(Nothing, settings)
                           f.Show()
                           ' Inquire asks the keypad for its build date, serial, model and code
                           ' count and lists them. A fresh keypad also gets a serial of six
                           ' lowercase hex digits, stored in the settings.
                           f.BtnInquire.PerformClick()
                           Dim lines = Status(f)
                           Assert.Contains("-- Software Build Date: 05/14/2019", lines)
                           Assert.Matches("^[0-9a-f]{6}$", settings.SerialNumber)
                           Assert.Contains("-- Serial Number: " & settings.SerialNumber, lines)
                           Assert.Contains("-- Model ID Number: KP2500", lines)
                           Assert.Contains("-- Number of Codes: 0", lines)
                           Ui.WaitUntil(Function() Paths.Has(keypad.Log, "W: OK") AndAlso Paths.Has(keypad.Log, "B: OK"), 5)
                           ' Reading the serial back through a separate helper shows it reached
                           ' the keypad, not only the settings.
                           Assert.Equal(settings.SerialNumber, Ask(Chr(27) & "Y"))
                           ' Notepad writes the status lines beside the program and hands them to the desktop.
                           Dim output = Path.Combine(Paths.Bin, "output.txt")
                           File.Delete(output)
                           ' The file is written before the hand-off to the desktop, so a
                           ' Win32Exception from that hand-off still leaves output.txt to compare.
                           Try
                               f.BtnNotepad.PerformClick()
                           Catch ex As Win32Exception
                               ' Mono 6.8 hands no document to the desktop.
                           End Try
                           ' The file holds exactly the status lines, in order.
                           Assert.Equal(lines, File.ReadAllLines(output).ToList())
                       End Using
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SetNameStoresTheKeypadsNameFromOptionsAndTransmit()
        Ui.Run(Sub()
                   Using database As New Database, keypad As New Keypad
                       ' Writes the serial "ab12cd" into the keypad first, so Set Name has a
                       ' serial to show and to store the name under.
                       Ask(Chr(27) & "Wab12cd")
                       SettingsWithPort()
                       Dim main = StartMain(database)
                       Dim shownSerial As String = Nothing
                       ' Handlers must be registered before the click that opens their forms,
                       ' because Ui's timer runs each one once when a form of that type appears.
                       ' The name dialog opens from inside the Options handler and gets its own
                       ' turn.
                       Ui.WhenShown(Of FrmFriendlyName)(Sub(f)
                                                            shownSerial = f.LblSerialNumber.Text
                                                            f.TxtFriendlyName.Text = "Front Door"
                                                            f.BtnSave.PerformClick()
                                                        End Sub)
                       Ui.WhenShown(Of FrmOptions)(Sub(f)
                                                       f.BtnSetName.PerformClick()
                                                       ' Choosing another port lets go of the one in use.
                                                       Dim used = CType(Ui.Field(f, "_comHelper"), ComHelper)
                                                       Assert.True(used.IsTELSAVIAPortOpen)
                                                       f.CboSerialPort.SelectedIndex = 0
                                                       Assert.False(used.IsTELSAVIAPortOpen)
                                                       f.BtnExit.PerformClick()
                                                   End Sub)
                       ' The asserts right after rely on this click returning only once Options
                       ' and the name dialog have closed.
                       main.BtnOptions.PerformClick()
                       Assert.Equal("ab12cd", shownSerial)
                       ' The name is stored per serial: a settings object that knows only the
                       ' serial reads it back.
                       Dim stored As New TELSAVIASettings(1) With {.SerialNumber = "ab12cd"}
                       Assert.Equal("Front Door", stored.GetFriendlyName())

                       Dim shownName As String = Nothing
                       Ui.WhenShown(Of FrmFriendlyName)(Sub(f)
                                                            shownName = f.TxtFriendlyName.Text
                                                            ' Cancel leaves the stored name as it is; the test
                                                            ' records only what the dialog showed.
                                                            f.BtnCancel.PerformClick()
                                                        End Sub)
                       Ui.WhenShown(Of FrmTransmit)(Sub(f)
                                                        f.BtnSetName.PerformClick()
                                                        f.BtnExit.PerformClick()
                                                    End Sub)
                       ' Set Name on the transmit form reads the same serial, so its dialog opens
                       ' with the name saved through Options.
                       main.BtnTransmit.PerformClick()
                       Assert.Equal("Front Door", shownName)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SetNameWithoutAPortOrKeypadSaysSo()
        Ui.Run(Sub()
                   Using database As New Database
                       ' With no port in the settings, Set Name warns instead of talking to a
                       ' keypad.
                       Using f As New FrmOptions(New TELSAVIASettings(1), Nothing)
                           f.Show()
                           f.BtnSetName.PerformClick()
                       End Using
                       ' A saved port with no device behind it gets a different warning that names
                       ' the port.
                       Using f As New FrmOptions(SettingsWithPort("/dev/ttyS_COM8"), Nothing)
                           f.Show()
                           f.BtnSetName.PerformClick()
                       End Using
                       ' Messages keeps the texts in the order the boxes opened, and each box was
                       ' dismissed with its last button.
                       Assert.StartsWith("A Serial Port is not selected.", Ui.Messages(0))
                       Assert.StartsWith("Unable to open the Comport: /dev/ttyS_COM8", Ui.Messages(1))
                   End Using
               End Sub)
    End Sub
End Class
