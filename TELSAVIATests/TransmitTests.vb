Imports System.IO
Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' The transmit from the main form, and the stops it makes before anything is sent.
''' </summary>
Public Class TransmitTests
    ''' <summary>
    ''' Transmits with the school's stored options, as Transmit on the main form does, and
    ''' returns the status lines.
    ''' </summary>
    Private Shared Function Transmit(database As Database, options As Action(Of TELSAVIASettings), Optional enrolledOnly As Boolean = False) As List(Of String)
        ' The options callback sets the rest, and SaveMain stores everything before StartMain, so
        ' the form loads these choices.
        Dim settings = SettingsWithPort()
        options(settings)
        settings.SaveMain()
        Dim main = StartMain(database)
        main.CkBxEnrolled.Checked = enrolledOnly
        Dim lines As List(Of String) = Nothing
        ' The handler clicks Transmit and copies the status lines before Exit closes the dialog.
        ' If the dialog never opens, lines stays Nothing.
        Ui.WhenShown(Of FrmTransmit)(Sub(f)
                                         f.BtnTransmit.PerformClick()
                                         lines = f.LstStatus.Items.Cast(Of String).ToList()
                                         f.BtnExit.PerformClick()
                                     End Sub)
        main.BtnTransmit.PerformClick()
        ' Closing the main form lets a later call in the same test start a new one.
        main.Close()
        Return lines
    End Function

    <Fact>
    Public Sub TransmitSendsTheSettingsAndTheChosenCodesAndRecordsThem()
        Ui.Run(Sub()
                   Using database As New Database, keypad As New Keypad
                       Dim restricted As New TELSAVIASettings(1)
                       ' The restricted code is added to the loaded lists and saved under
                       ' Restricted for school 1 before the transmit.
                       CodeLists.LoadLists(restricted, False, False)
                       CodeLists.RestrictedCodes.Add(New BasicTELSAVIAItem With {.First = "Lost", .Code = "5555"})
                       CodeLists.SaveChanges(ListUsage.Restricted, 1)
                       ' The codes file is deleted first, so the file read below can only come
                       ' from this transmit.
                       File.Delete(CodesFile)
                       Dim lines = Transmit(database, Sub(s)
                                                          s.Accounts = ImportType.VisibleOnly
                                                          s.Employees = ImportType.IncludeHidden
                                                          s.AdditionalCodes = True
                                                      End Sub, enrolledOnly:=True)
                       ' Six codes are sent and three restricted ones are held back. The other
                       ' checks rely on this count of 6.
                       Assert.Contains("6 Codes were correctly sent to the TELSAVIA!", lines)
                       Assert.Contains("3 Restricted codes not being transmitted.", lines)
                       ' Ask reads the keypad's codes back as one string: six four-digit codes in
                       ' the order 1111, 2222, 6666, 7777, 1212, 1313.
                       Assert.Equal("111122226666777712121313", Ask(Chr(27) & "D"))
                       ' Each command the transmit sends must show OK in the keypad log, and the N
                       ' line reports the 6 codes.
                       For Each expected In {"L: OK", "T: OK", "M: OK", "R: OK", "G: OK", "N: 6"}
                           Ui.WaitUntil(Function() Paths.Has(keypad.Log, expected), 5)
                       Next
                       Dim codes = File.ReadAllLines(CodesFile)
                       Assert.True(IsDate(codes(0)))
                       Assert.Equal("1111" & Chr(30) & "Maria Lopez - [Zalnevel]", codes(1))
                       Assert.Equal("1313" & Chr(30) & "Night Cleaner - [TELSAVIA]", codes(6))
                       Assert.Single(database.CallsOf("G_EventLog_Insert_Identity"))
                       Assert.Single(database.CallsOf("G_ExtrasData_TELSAVIA_Transmit"))
                       ' One transmitted record is written per code sent, next to a single
                       ' event-log row and a single extras row.
                       Assert.Equal(6, database.CallsOf("G_TELSAVIA_Transmitted_InsertRecord").Count)
                       Assert.Contains(database.CallsOf("G_TELSAVIA_Transmitted_InsertRecord"), Function(c) c.Contains("@RecordID=102, @TELSAVIACode=2222, @RecordSource=1"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DuplicateCodesStopTheTransmitAndAreListed()
        Ui.Run(Sub()
                   Using database As New Database, keypad As New Keypad
                       CodeLists.LoadLists(New TELSAVIASettings(1), False, False)
                       ' This additional code repeats an account's 1111. Both holders are listed
                       ' with their source, and nothing is uploaded.
                       CodeLists.AdditionalCodes.Add(New BasicTELSAVIAItem With {.First = "Copy", .Last = "Maria", .Code = "1111"})
                       CodeLists.SaveChanges(ListUsage.Additional, 1)
                       Dim lines = Transmit(database, Sub(s)
                                                          s.Accounts = ImportType.VisibleOnly
                                                          s.AdditionalCodes = True
                                                      End Sub)
                       Assert.Contains("1 duplicate codes found!", lines)
                       Assert.Contains("-- 1111 - Maria Lopez - Account", lines)
                       Assert.Contains("-- 1111 - Copy Maria - Additional", lines)
                       Assert.Contains("Please correct duplicate codes before transmitting to the Keyless Entry System!", lines)
                       Assert.False(Paths.Has(keypad.Log, "U: OK"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub NoCodeOrMoreThan2500CodesStopTheTransmit()
        Ui.Run(Sub()
                   Using database As New Database, keypad As New Keypad
                       ' With accounts set to DoNotImport and nothing else chosen, there is no
                       ' code to send.
                       Dim lines = Transmit(database, Sub(s) s.Accounts = ImportType.DoNotImport)
                       Assert.Contains("There are no valid codes to transmit!", lines)
                       CodeLists.LoadLists(New TELSAVIASettings(1), False, False)
                       ' Codes 100001 to 102501 add 2501 six-digit entries. The reported 2503
                       ' shows the count includes two codes from outside these.
                       For code = 1 To 2501
                           CodeLists.AdditionalCodes.Add(New BasicTELSAVIAItem With {.First = "Guest", .Code = (100000 + code).ToString()})
                       Next
                       CodeLists.SaveChanges(ListUsage.Additional, 1)
                       lines = Transmit(database, Sub(s) s.AdditionalCodes = True)
                       Assert.Contains("You have exceeded the maximum number of codes (2500) allowed!", lines)
                       Assert.Contains("You are attempting to transmit 2503 codes...", lines)
                       ' The missing "U: OK" shows that the upload step was never reached.
                       Assert.False(Paths.Has(keypad.Log, "U: OK"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AKeypadThatDoesNotAnswerFailsTheTransmit()
        Ui.Run(Sub()
                   Using database As New Database, pair As New Keypad(withKeypad:=False)
                       ' With no keypad answering, the transmit fails at the TcLengthCodeList step
                       ' and also shows an error message box.
                       Dim lines = Transmit(database, Sub(s) s.AdditionalCodes = True)
                       Assert.Contains("Failed transmitting TcLengthCodeList to Keyless Entry System.", lines)
                       Assert.StartsWith("The following error was detected trying to transmit codes to the TELSAVIA Keypad.", Ui.Messages(0))
                   End Using
               End Sub)
    End Sub
End Class
