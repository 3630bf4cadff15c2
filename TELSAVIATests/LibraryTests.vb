Imports System.ComponentModel
Imports System.Data
Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' The library's rules that need no stand-in, and the jobs of the password dialog, the help
''' button and the lock messages.
''' </summary>
Public Class LibraryTests
    <Fact>
    Public Sub ConnectionStringGetsADefaultCatalogAndAnUnparsableOneBecomesNothing()
        ' A string without a catalog gets the default catalog added, while one that names a
        ' catalog keeps it.
        Constants.ConnectionString = "Data Source=127.0.0.1,1433"
        Assert.Contains("Initial Catalog=Zalnevel", Constants.ConnectionString)
        Constants.ConnectionString = "Data Source=db;Initial Catalog=Other"
        Assert.Contains("Initial Catalog=Other", Constants.ConnectionString)
        ' A string the parser refuses is stored as Nothing rather than throwing.
        Constants.ConnectionString = "not a connection string"
        Assert.Null(Constants.ConnectionString)
    End Sub

    <Fact>
    Public Sub SimpleEncryptShiftsByAHundredAndTurnsBack()
        ' Each character moves up by 100: "A" (65) becomes 165 and "0" (48) becomes 148.
        Assert.Equal(ChrW(165) & ChrW(148), Constants.SimpleEncrypt("A0"))
        ' Encrypting twice gives the input back, so the same call both encrypts and decrypts this
        ' text.
        Assert.Equal("2y75Pe6GNN", Constants.SimpleEncrypt(Constants.SimpleEncrypt("2y75Pe6GNN")))
    End Sub

    <Fact>
    Public Sub ParseEnumMatchesNamesAndRefusesEmptyOrUnknownValues()
        ' With True the name matches regardless of case, while the two-argument call below uses
        ' the exact name.
        Assert.Equal(ImportType.VisibleOnly, Constants.ParseEnum(GetType(ImportType), "visibleonly", True))
        Assert.Equal(ImportType.DoNotImport, Constants.ParseEnum(GetType(ImportType), "DoNotImport"))
        ' An empty value is refused with ArgumentNullException, and a name not in the enum with
        ' ArgumentException.
        Assert.Throws(Of ArgumentNullException)(Function() Constants.ParseEnum(GetType(ImportType), "", False))
        Assert.Throws(Of ArgumentException)(Function() Constants.ParseEnum(GetType(ImportType), "Everything", False))
    End Sub

    <Fact>
    Public Sub QueryChoosesTheCommandTypeAndTimeoutAndDropsTheParameters()
        Using dal As New SqlDataAccessLayer
            ' Nothing here executes, so the connection string only needs to parse and no server is
            ' reached.
            dal.CreateConnection("Data Source=127.0.0.1,1")
            dal.Query = "G_Schools_GetInfoBySchoolID"
            dal.AddParameter("@SchoolID", 1)
            ' Setting Query picks the command type from its text: a bare procedure name runs as
            ' StoredProcedure with a 300-second timeout.
            Assert.Equal(CommandType.StoredProcedure, dal.Command.CommandType)
            Assert.Equal(300, dal.Timeout)
            ' SQL text runs as Text with a 90-second timeout, and setting Query drops the
            ' parameter added for the previous query.
            dal.Query = "SELECT value FROM fn_listextendedproperty('VER', default, default, default, default, default, default)"
            Assert.Equal(CommandType.Text, dal.Command.CommandType)
            Assert.Equal(90, dal.Timeout)
            Assert.Equal(0, dal.Parameters.Count)
            ' A value carrying a quote and comment marks is refused with ArgumentException, while
            ' a plain name with a space is accepted.
            Assert.Throws(Of ArgumentException)(Function() dal.AddParameter("@Name", "x'; DROP TABLE Schools --"))
            dal.AddParameter("@Name", "O Brien")
        End Using
    End Sub

    <Fact>
    Public Sub SortableBindingListSortsBothWays()
        Dim list As New SortableBindingList(Of BasicTELSAVIAItem)
        For Each code In {"2", "3", "1"}
            list.Add(New BasicTELSAVIAItem With {.Code = code})
        Next
        ' Sorting goes through IBindingList, the interface a bound grid calls.
        Dim sortable As IBindingList = list
        sortable.ApplySort(TypeDescriptor.GetProperties(GetType(BasicTELSAVIAItem))("Code"), ListSortDirection.Ascending)
        Assert.Equal({"1", "2", "3"}, list.Select(Function(i) i.Code))
        ' Sorting again in the other direction reorders the same list in place.
        sortable.ApplySort(TypeDescriptor.GetProperties(GetType(BasicTELSAVIAItem))("Code"), ListSortDirection.Descending)
        Assert.Equal({"3", "2", "1"}, list.Select(Function(i) i.Code))
        Assert.True(sortable.IsSorted)
    End Sub

    <Fact>
    Public Sub PasswordDialogAcceptsOnlyTheKey()
        Ui.Run(Sub()
                   Dim stayedOpen As Boolean
                   ' ShowDialog blocks this thread, so the dialog is driven from a handler that Ui
                   ' runs from the dialog's own message queue.
                   Ui.WhenShown(Of FrmPassword)(Sub(f)
                                                    f.TxtPassword.Text = "guess"
                                                    ' A wrong password shows a message and leaves the
                                                    ' dialog open; only Constants.KEY closes it with OK.
                                                    f.BtnOK.PerformClick()
                                                    stayedOpen = f.Visible
                                                    f.TxtPassword.Text = Constants.KEY
                                                    f.BtnOK.PerformClick()
                                                End Sub)
                   Using dialog As New FrmPassword
                       Assert.Equal(DialogResult.OK, dialog.ShowDialog())
                   End Using
                   Assert.True(stayedOpen)
                   Assert.Equal({"The password is not correct."}, Ui.Messages)
                   ' Cancel closes the dialog with DialogResult.Cancel.
                   Ui.WhenShown(Of FrmPassword)(Sub(f) f.BtnCancel.PerformClick())
                   Using dialog As New FrmPassword
                       Assert.Equal(DialogResult.Cancel, dialog.ShowDialog())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpLinkNeedsAFormName()
        ' The empty name fails before anything is launched, so this check runs outside Ui.Run.
        Assert.Throws(Of ArgumentNullException)(Sub() TELSAVIASettings.LaunchHelpLink(""))
        Ui.Run(Sub()
                   ' OnHelpButtonClicked is protected on Form, so it is invoked by reflection to
                   ' run this form's help handler.
                   Dim help = New FrmOptions(Nothing, New ComHelper("None Selected"))
                   ' On a desktop the page opens; Mono hands no URL to a desktop, which the warning says.
                   GetType(Form).GetMethod("OnHelpButtonClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                       Invoke(help, {New CancelEventArgs()})
                   ' Assert.All also passes with no messages, so the test holds whether the page
                   ' opens or the warning shows, and any other message fails it.
                   Assert.All(Ui.Messages, Sub(m) Assert.Equal("An unexpected error was encountered while launching the help link.", m))
               End Sub)
    End Sub
End Class
