Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' The enabled flag, the transmit options, the Options dialog and the settings rules they rest on.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub DisablingIsStoredWhenConfirmedOnClose()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim main = StartMain(database)
                       ' Unchecking the flag disables Transmit at once, before anything is saved.
                       main.ChkEnableTELSAVIA.Checked = False
                       Assert.False(main.BtnTransmit.Enabled)
                       ' The queued Yes answers the save prompt that closing raises.
                       Ui.Answer("Yes")
                       main.Close()
                       Assert.StartsWith("Do you want to save the TELSAVIA Enabled Value?", Ui.Messages.Last())
                       ' A fresh settings object for school 1 reads the stored value, so the check
                       ' does not depend on the form's in-memory copy.
                       Assert.False(New TELSAVIASettings(1).TelsaviaEnabled)
                       Assert.False(StartMain(database).ChkEnableTELSAVIA.Checked)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TransmitOptionsAreSavedOnCloseAndShownAtTheNextStart()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim main = StartMain(database)
                       main.RdgEDVHA.Checked = True
                       main.RdgELVAO.Checked = True
                       main.ChkAdditionalCodes.Checked = True
                       ' Closing stores these options without an answer being queued. The stored
                       ' values show that RdgEDVHA maps to IncludeHidden for employees and
                       ' RdgELVAO to VisibleOnly for vendors.
                       main.Close()
                       Dim stored As New TELSAVIASettings(1)
                       Assert.Equal(ImportType.IncludeHidden, stored.Employees)
                       Assert.Equal(ImportType.VisibleOnly, stored.Vendors)
                       Assert.True(stored.AdditionalCodes)
                       main = StartMain(database)
                       Assert.True(main.RdgEDVHA.Checked AndAlso main.RdgELVAO.Checked AndAlso main.ChkAdditionalCodes.Checked)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub OptionsSaveEveryChoiceAndNoOnClosePutsThemBack()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim main = StartMain(database)
                       Ui.WhenShown(Of FrmOptions)(Sub(f)
                                                       ' The five-digit choice stays disabled until the
                                                       ' confirmation text is typed. The value typed here
                                                       ' has spaces around it and still unlocks the choice.
                                                       Assert.False(f.Rdo5Digits.Enabled)
                                                       f.TxtIAmSure.Text = " I AM SURE "
                                                       f.Rdo5Digits.Checked = True
                                                       f.CboCodeEntryDelay.SelectedIndex = 3
                                                       f.CboAnnouncementBell.SelectedIndex = 6
                                                       f.CboUnlockDoor.SelectedIndex = 5
                                                       ' Save becomes enabled only after the changes, so
                                                       ' the test waits for it before clicking.
                                                       Ui.WaitUntil(Function() f.BtnSave.Enabled)
                                                       f.BtnSave.PerformClick()
                                                       f.BtnExit.PerformClick()
                                                   End Sub)
                       main.BtnOptions.PerformClick()
                       ' Saving shows exactly one message, the log-out notice.
                       Assert.Equal({"You will need to log out of Zalnevel for the settings to take affect."}, Ui.Messages)
                       Dim stored As New TELSAVIASettings(1)
                       ' NumberOfDigits is stored two below the digit count: choosing 5 digits
                       ' stores 3. The combo indexes 3, 6 and 5 are stored as they are.
                       Assert.Equal({3, 3, 6, 5}, {stored.NumberOfDigits, stored.CodeEntryDelay, stored.AnnouncementBell, stored.UnlockDoorFor})

                       Ui.WhenShown(Of FrmOptions)(Sub(f)
                                                       Assert.True(f.Rdo5Digits.Checked)
                                                       Assert.Equal(3, f.CboCodeEntryDelay.SelectedIndex)
                                                       f.CboWaitFor.SelectedIndex = 4
                                                       ' No to the exit prompt must discard the WaitFor
                                                       ' change that has not been saved.
                                                       Ui.Answer("No")
                                                       f.BtnExit.PerformClick()
                                                   End Sub)
                       ' The form's private settings object is read by reflection to check that
                       ' the in-memory copy is put back too, not only the database.
                       Dim settings = CType(Ui.Field(main, "_settings"), TELSAVIASettings)
                       main.BtnOptions.PerformClick()
                       Assert.Equal("Do you want to save your settings?", Ui.Messages.Last())
                       Assert.Equal(0, settings.WaitFor)
                       Assert.Equal(0, New TELSAVIASettings(1).WaitFor)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DirtyFlagsFollowTheirOwnFieldsAndCancelRestores()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim settings As New TELSAVIASettings(1)
                       ' isDirty covers both groups. GuestDoorBell marks only the settings group,
                       ' and Vendors only the main group.
                       Assert.False(settings.isDirty)
                       settings.GuestDoorBell = 1
                       Assert.True(settings.isSettingsDirty)
                       Assert.False(settings.isMainDirty)
                       settings.Vendors = ImportType.IncludeHidden
                       Assert.True(settings.isMainDirty)
                       ' Each group has its own cancel, and both are needed before isDirty is
                       ' false. Cancelling also restores GuestDoorBell to 0.
                       settings.CancelSettings()
                       settings.CancelMain()
                       Assert.False(settings.isDirty)
                       Assert.Equal(0, settings.GuestDoorBell)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub CodeLengthIsStoredForTheSchoolAndTheMachineKeepsMinus999()
        Ui.Run(Sub()
                   Using database As New Database
                       Dim settings As New TELSAVIASettings(1) With {.NumberOfDigits = 4}
                       settings.SaveSettings()
                       ' With NumberOfDigits set to 4, the shared NumDigits reads back 6, again
                       ' two more than the stored value.
                       Assert.Equal(6, TELSAVIASettings.NumDigits)
                       ' The machine-level save writes -999 for the digit count, while the school
                       ' option row with DefaultOptionID 2 holds the real value 4.
                       Assert.Contains(database.CallsOf("G_TELSAVIA_SaveSettingsByMachineName"), Function(c) c.Contains("@NumberOfDigits=-999"))
                       Assert.Contains(database.CallsOf("G_OptionsSchool_BackDoorInsertUpdate"), Function(c) c.Contains("@DefaultOptionID=2, @Value=4"))
                       Assert.Equal(4, New TELSAVIASettings(1).NumberOfDigits)
                       ' School 2 keeps its own value, so the save touched only school 1.
                       Assert.Equal(2, New TELSAVIASettings(2).NumberOfDigits)
                   End Using
               End Sub)
    End Sub
End Class
