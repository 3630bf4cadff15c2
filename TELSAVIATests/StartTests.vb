Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' TELSAVIA's start and load.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub ArgumentErrorsAndAnUnreadableDatabaseGiveTheirMessages()
        Ui.Run(Sub()
                   ' The arguments are checked in order: first their presence, then the connection
                   ' string, the user ID and the school ID, each by its own message.
                   Assert.Equal("This program is intended to be launched from Zalnevel.", FirstMessage("TELSAVIA.exe", ""))
                   Assert.Equal("Invalid Connection String.", FirstMessage("TELSAVIA.exe", "nonsense 7 1"))
                   Assert.Equal("Invalid User ID.", FirstMessage("TELSAVIA.exe", """Data Source=127.0.0.1,1"" seven 1"))
                   Assert.Equal("Invalid School ID.", FirstMessage("TELSAVIA.exe", """Data Source=127.0.0.1,1"" 7 one"))
                   ' A well-formed connection string to a port where nothing answers, with a
                   ' 2-second timeout, ends in the update message.
                   Assert.StartsWith("You must Update Zalnevel", FirstMessage("TELSAVIA.exe", """Data Source=127.0.0.1,1;Connect Timeout=2;Encrypt=False"" 7 1"))
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadShowsTheSchoolItsStoredSettingsAndTheEnabledFlag()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim stored As New TELSAVIASettings(1) With {.Accounts = ImportType.VisibleOnly, .RestrictedCodes = True}
                       ' The options are saved before the start so that loading has to read them
                       ' back from the database.
                       stored.SaveMain()
                       Dim main = StartMain(database)
                       Assert.Equal("Lincoln Elementary School", main.LblCaption.Text)
                       Assert.True(main.ChkEnableTELSAVIA.Checked)
                       ' VisibleOnly accounts show as RdgFDVAO, and RestrictedCodes both checks
                       ' its box and enables the edit button.
                       Assert.True(main.RdgFDVAO.Checked)
                       Assert.True(main.RdgEDDNI.Checked)
                       Assert.True(main.ChkRestrictedCodes.Checked)
                       Assert.True(main.BtnEditRestricted.Enabled)
                       ' A normal load shows no message box.
                       Assert.Empty(Ui.Messages)
                   End Using
               End Sub)
    End Sub
End Class
