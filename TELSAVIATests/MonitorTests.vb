Imports System.ComponentModel
Imports System.IO
Imports TELSAVIA
Imports TELSAVIA.Utils
Imports TELSAVIAMonitor

''' <summary>
''' The monitor as TELSAVIA starts it, and the rules of its keypad entries and codes file.
''' </summary>
Public Class MonitorTests
    ''' <summary>
    ''' Everything up to the first ": " is cut off. For example, "10:42: Codes file found..."
    ''' becomes "Codes file found...", because the colon inside "10:42" has no space after it. A
    ''' line without ": " is returned unchanged.
    ''' </summary>
    Private Shared Function Lines(monitor As FrmTelsaviaMonitor) As List(Of String)
        ' Each line starts with the time it was shown.
        Return monitor.LstMonitor.Items.Cast(Of String).Select(Function(l) If(l.Contains(": "), l.Substring(l.IndexOf(": ") + 2), l)).ToList()
    End Function

    Private Shared Sub WriteCodesFile(ParamArray records As String())
        ' The first line is a date-and-time header, which the monitor reports as the file's
        ' creation time. Each "|" becomes Chr(30), the separator the transmit also writes between
        ' code and name.
        File.WriteAllLines(CodesFile, {$"{Now.ToShortDateString} {Now.ToShortTimeString}"}.Concat(records.Select(Function(r) r.Replace("|", Chr(30)))))
    End Sub

    ''' <summary>
    ''' /proc cmdline separates arguments with NUL characters. A process that ends or can't be read
    ''' gives an empty array, so the search below just skips it.
    ''' </summary>
    Private Shared Function CommandLine(running As Process) As String()
        Try
            Return File.ReadAllText($"/proc/{running.Id}/cmdline").Split(ChrW(0))
        Catch ex As IOException
            Return {}
        End Try
    End Function

    <Fact>
    Public Sub MonitorCodesStartsTheMonitorWithThePortAndTheKeyAndCloses()
        Ui.Run(Sub()
                   Using database As New Database, keypad As New Keypad
                       SettingsWithPort()
                       Dim main = StartMain(database)
                       ' The ids taken before the click limit the search to processes started by
                       ' it.
                       Dim before = Process.GetProcesses().Select(Function(p) p.Id).ToList()
                       main.BtnMonitor.PerformClick()
                       ' Starting the monitor closes and disposes the main form at once.
                       Assert.True(main.IsDisposed)
                       Dim started As Tuple(Of Process, String()) = Nothing
                       Ui.WaitUntil(Function()
                                        ' SingleOrDefault returns Nothing while no new process
                                        ' names the monitor executable, so the wait keeps polling.
                                        ' It throws if two such processes appear.
                                        started = Process.GetProcesses().Where(Function(p) Not before.Contains(p.Id)).
                                            Select(Function(p) Tuple.Create(p, CommandLine(p))).
                                            SingleOrDefault(Function(t) t.Item2.Any(Function(a) a.EndsWith("TELSAVIAMonitor.exe")))
                                        Return started IsNot Nothing
                                    End Function)
                       Try
                           ' The trailing NUL leaves an empty last element, so empty entries are
                           ' dropped first. The last two remaining arguments are then the port and
                           ' the key.
                           Dim args = started.Item2.Where(Function(a) a <> "").ToList()
                           Assert.Equal(keypad.Port, args(args.Count - 2))
                           Dim monitor = TELSAVIAMonitor.My.MyProject.Forms.FrmTelsaviaMonitor
                           ' The key passed on the command line must encrypt to the expected value
                           ' with the monitor form's SimpleEncrypt.
                           Assert.Equal("2y75Pe6GNN", monitor.SimpleEncrypt(args.Last()))
                       Finally
                           ' The kill sits in Finally so the started process ends even when an
                           ' assertion above fails.
                           started.Item1.Kill()
                       End Try
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TheMonitorNeedsThePortAndTheKey()
        Ui.Run(Sub()
                   ' Passing the expected encrypted value in place of the key that produces it is
                   ' refused just like passing no arguments.
                   Assert.Equal("This program is intended to be launched from TELSAVIA.", FirstMessage("TELSAVIAMonitor.exe", ""))
                   Assert.Equal("This program is intended to be launched from TELSAVIA.", FirstMessage("TELSAVIAMonitor.exe", $"{Keypad.Port} 2y75Pe6GNN"))
               End Sub)
    End Sub

    <Fact>
    Public Sub StartReadsTheCodesFileOrDisablesTheButtonsWithoutIt()
        Ui.Run(Sub()
                   ' Two well-formed records give the count line "2 records loaded...".
                   WriteCodesFile("1111|Maria Lopez - [Zalnevel]", "1212|Front Office - [TELSAVIA]")
                   Dim monitor = StartMonitor()
                   Dim shown = Lines(monitor)
                   Assert.Equal("Codes file found...", shown(0))
                   Assert.StartsWith("Loading Codes file created on - ", shown(1))
                   Assert.Equal("2 records loaded...", shown(2))
                   monitor.Dispose()
                   ' Without the file, the monitor shows exactly the two warning lines and
                   ' disables Start, Clear and Notepad.
                   File.Delete(CodesFile)
                   monitor = StartMonitor()
                   Assert.Equal({"Codes file not found!", "Codes need to be retransmitted!"}, Lines(monitor))
                   Assert.False(monitor.BtnStart.Enabled OrElse monitor.BtnClear.Enabled OrElse monitor.BtnNotepad.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub ARepeatedCodeStopsReadingTheCodesFileAtItsLine()
        Ui.Run(Sub()
                   WriteCodesFile("1111|Maria Lopez - [Zalnevel]", "not a record", "1111|Copy - [TELSAVIA]", "2222|Tom Lopez - [Zalnevel]")
                   Dim shown = Lines(StartMonitor())
                   Assert.Contains("Error reading Codes file, line 4", shown)
                   ' Reading stops at the error, so no count line follows.
                   Assert.DoesNotContain("2 records loaded...", shown)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheMonitorShowsEachTypedCodeStopsClearsAndReportsALostKeypad()
        Ui.Run(Sub()
                   Using keypad As New Keypad
                       WriteCodesFile("1111|Maria Lopez - [Zalnevel]")
                       Dim monitor = StartMonitor()
                       ' Monitoring begins on start, so the button already offers Stop.
                       Assert.Equal("Stop", monitor.BtnStart.Text)
                       ' The S drops the leading 12, as the last test shows, so only 1111 is
                       ' looked up.
                       keypad.Type("12S1111")
                       Ui.WaitUntil(Function() Lines(monitor).Contains("1111 - Maria Lopez - [Zalnevel]"))
                       ' A code missing from the codes file is still listed, marked as invalid.
                       keypad.Type("9999")
                       Ui.WaitUntil(Function() Lines(monitor).Contains("9999 - Invalid Code Entered"))
                       ' Notepad writes the lines beside the program and hands them to the desktop.
                       Dim written = Path.Combine(Paths.Bin, "monitor.txt")
                       ' The file is deleted first, so the comparison reads only what this click
                       ' writes.
                       File.Delete(written)
                       Try
                           monitor.BtnNotepad.PerformClick()
                       Catch ex As Win32Exception
                           ' Mono 6.8 hands no document to the desktop.
                       End Try
                       ' The file holds the list's full lines with their times, not the stripped
                       ' form returned by Lines.
                       Assert.Equal(monitor.LstMonitor.Items.Cast(Of String), File.ReadAllLines(written))
                       monitor.BtnStart.PerformClick()
                       Assert.Equal("Stopped Monitoring Codes", Lines(monitor).Last())
                       Assert.Equal("Start", monitor.BtnStart.Text)
                       ' Monitoring is restarted so that losing the keypad is noticed. The monitor
                       ' then stops by itself and the button returns to Start.
                       monitor.BtnStart.PerformClick()
                       keypad.Unplug()
                       Ui.WaitUntil(Function() Lines(monitor).Contains("TELSAVIA device was not found, please check connections") AndAlso monitor.BtnStart.Text = "Start")
                       monitor.BtnClear.PerformClick()
                       Assert.Empty(monitor.LstMonitor.Items)
                       monitor.BtnExit.PerformClick()
                       Assert.True(monitor.IsDisposed)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AnEntryEndsAtOAndSDropsWhatCameBefore()
        Ui.Run(Sub()
                   Using pair As New Keypad(withKeypad:=False)
                       ' withKeypad:=False gives the port pair with nothing answering. The test
                       ' writes to the far end itself, using a one-byte buffer and a Flush after
                       ' each part so every part goes out when written.
                       Using helper As New ComHelper(Keypad.Port), keypadEnd As New FileStream(Keypad.FarEnd, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
                           Dim entered As New List(Of String)
                           ' Each change notice records EnteredCode as it is at that moment, so
                           ' the list holds every completed entry in order.
                           AddHandler helper.PropertyChanged, Sub(sender, e) entered.Add(helper.EnteredCode)
                           helper.OpenTELSAVIAPort()
                           helper.StartMonitoring()
                           ' Traced: "12" then "S" drops 12; "34" and "5O" end the entry "345"; in
                           ' "7S89O" the S drops 7 and the O ends "89".
                           For Each part In {"12", "S", "34", "5O", "7S89O"}
                               keypadEnd.Write(Text.Encoding.ASCII.GetBytes(part), 0, part.Length)
                               keypadEnd.Flush()
                               ' The pause makes each part arrive on its own rather than merged
                               ' with the next.
                               Threading.Thread.Sleep(100)
                           Next
                           ' The wait ends once two entries have arrived. The assertion then also
                           ' proves that no third entry came in by that time.
                           Ui.WaitUntil(Function() entered.Count > 1)
                           Assert.Equal({"345", "89"}, entered)
                       End Using
                   End Using
               End Sub)
    End Sub
End Class
