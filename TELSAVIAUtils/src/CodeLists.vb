''' <summary>
''' The code lists that the code forms edit and the transmit sends: the people's codes from the
''' host program's database and TELSAVIA's own additional and restricted codes. Each list is
''' Nothing until loaded.
''' </summary>
Public NotInheritable Class CodeLists
    ''' <summary>
    ''' Table 1 is a person of the host program; TELSAVIA's own codes use these.
    ''' </summary>
    Private Const PersonTable As Integer = 1
    Private Const AdditionalTable As Integer = 2
    Private Const RestrictedTable As Integer = 3
    ''' <summary>
    ''' Set only by LoadLists and read by LoadCodes, so CancelChanges reloads codes for the school
    ''' of the last LoadLists, not for the schoolID that SaveChanges is given.
    ''' </summary>
    Private Shared _schoolID As Integer

    ''' <summary>
    ''' These lists are only read from the database here; SaveChanges writes only AdditionalCodes or
    ''' RestrictedCodes, never PersonCodes.
    ''' </summary>
    Public Shared Property PersonCodes As SortableBindingList(Of BasicTELSAVIAItem)
    Public Shared Property AdditionalCodes As SortableBindingList(Of BasicTELSAVIAItem)
    Public Shared Property RestrictedCodes As SortableBindingList(Of BasicTELSAVIAItem)

    ''' <summary>
    ''' After this, every list is Nothing again, so LoadLists must run before a list is read or
    ''' saved.
    ''' </summary>
    Public Shared Sub ClearAllLists()
        PersonCodes = Nothing
        AdditionalCodes = Nothing
        RestrictedCodes = Nothing
    End Sub

    ''' <summary>
    ''' People are read for the kinds that the settings import (DoNotImport leaves a kind out,
    ''' IncludeHidden adds the hidden ones), enrolled or employed only where asked.
    ''' </summary>
    Public Shared Sub LoadLists(settings As TELSAVIASettings, enrolledOnly As Boolean, employedOnly As Boolean)
        ' Stored before anything else because the LoadCodes calls at the end of this method read
        ' it.
        _schoolID = settings.SchoolID
        Dim people As New SortableBindingList(Of BasicTELSAVIAItem)
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_GetInfoBySchoolID"
            dataLayer.AddParameter("@SchoolID", settings.SchoolID)
            ' A kind is included unless it is DoNotImport, and its hidden ones are included only
            ' under IncludeHidden. For example, Employees = IncludeHidden sends True for both
            ' @IncludeEmployees and @IncludeHiddenEmployees, while DoNotImport sends False for
            ' both.
            dataLayer.AddParameter("@IncludeAccounts", settings.Accounts <> ImportType.DoNotImport)
            dataLayer.AddParameter("@IncludeEmployees", settings.Employees <> ImportType.DoNotImport)
            dataLayer.AddParameter("@IncludeVendors", settings.Vendors <> ImportType.DoNotImport)
            dataLayer.AddParameter("@IncludeHiddenAccounts", settings.Accounts = ImportType.IncludeHidden)
            dataLayer.AddParameter("@IncludeHiddenEmployees", settings.Employees = ImportType.IncludeHidden)
            dataLayer.AddParameter("@IncludeHiddenVendors", settings.Vendors = ImportType.IncludeHidden)
            dataLayer.AddParameter("@EnrolledOnly", enrolledOnly)
            dataLayer.AddParameter("@EmployedOnly", employedOnly)
            Using dt As DataTable = dataLayer.ExecuteDataTable
                For Each row As DataRow In dt.Rows
                    Dim item = NewItem(row, PersonTable)
                    ' WhichTable only chooses the label: 1 gives Account, 2 Student, 3 Employee,
                    ' and any other value Vendor. The item's Table stays PersonTable in every
                    ' case.
                    Select Case DirectCast(row("WhichTable"), Integer)
                        Case 1
                            item.TableDisplay = "Account"
                        Case 2
                            item.TableDisplay = "Student"
                        Case 3
                            item.TableDisplay = "Employee"
                        Case Else
                            item.TableDisplay = "Vendor"
                    End Select
                    people.Add(item)
                Next
            End Using
        End Using
        ' The people list is assigned only after the reader is closed. The two own lists each open
        ' their own connection through LoadCodes.
        PersonCodes = people
        AdditionalCodes = LoadCodes(ListUsage.Additional)
        RestrictedCodes = LoadCodes(ListUsage.Restricted)
    End Sub

    ''' <summary>
    ''' Drops the list's unsaved edits by reading it again.
    ''' </summary>
    Public Shared Sub CancelChanges(usage As ListUsage)
        ' Any other usage leaves both lists as they are.
        If usage = ListUsage.Additional Then
            AdditionalCodes = LoadCodes(usage)
        ElseIf usage = ListUsage.Restricted Then
            RestrictedCodes = LoadCodes(usage)
        End If
    End Sub

    ''' <summary>
    ''' Writes the new and changed items of the list; a new item gets the ID its row was given.
    ''' </summary>
    Public Shared Sub SaveChanges(usage As ListUsage, schoolID As Integer)
        ' Any usage other than Additional picks RestrictedCodes. The chosen list must already be
        ' loaded, since it is enumerated directly.
        Dim list = If(usage = ListUsage.Additional, AdditionalCodes, RestrictedCodes)
        For Each item In list
            ' Clean items are skipped. An item whose ID is 0 is always dirty, so it is written.
            If item.isDirty Then
                ' Table and label are set from usage before writing, so an item added to the list
                ' with no Table set is saved under that list's table.
                item.Table = TableOf(usage)
                item.TableDisplay = usage.ToString()
                Using dataLayer As New SqlDataAccessLayer
                    dataLayer.CreateConnection(ConnectionString, Nothing)
                    dataLayer.Query = "G_TELSAVIA_Codes_InsertUpdate"
                    dataLayer.AddParameter("@ID", item.ID)
                    dataLayer.AddParameter("@SchoolID", schoolID)
                    dataLayer.AddParameter("@Table", item.Table)
                    dataLayer.AddParameter("@First", item.First)
                    dataLayer.AddParameter("@Last", item.Last)
                    dataLayer.AddParameter("@TELSAVIACode", item.Code)
                    dataLayer.AddParameter("@Restrict", item.Restrict)
                    ' The procedure's scalar result becomes the item's ID. For a new item this
                    ' replaces 0, so isNew turns False and a later save sends that ID again.
                    item.ID = dataLayer.ExecuteScalarInt()
                End Using
                ' Called only after the write, so the originals match what was stored and isDirty
                ' turns False.
                item.MarkClean()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Additional gives 2; anything else gives 3.
    ''' </summary>
    Private Shared Function TableOf(usage As ListUsage) As Integer
        Return If(usage = ListUsage.Additional, AdditionalTable, RestrictedTable)
    End Function

    Private Shared Function LoadCodes(usage As ListUsage) As SortableBindingList(Of BasicTELSAVIAItem)
        Dim codes As New SortableBindingList(Of BasicTELSAVIAItem)
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_Codes_GetBySchoolID"
            dataLayer.AddParameter("@SchoolID", _schoolID)
            dataLayer.AddParameter("@Table", TableOf(usage))
            Using dt As DataTable = dataLayer.ExecuteDataTable
                For Each row As DataRow In dt.Rows
                    Dim item = NewItem(row, TableOf(usage))
                    ' Restrict is read only for TELSAVIA's own codes; person items never set it,
                    ' so it stays False.
                    item.Restrict = DirectCast(row("Restrict"), Boolean)
                    item.TableDisplay = usage.ToString()
                    ' Called after every setter, so a loaded item counts as dirty only once it is
                    ' edited or when its ID is 0.
                    item.MarkClean()
                    codes.Add(item)
                Next
            End Using
        End Using
        Return codes
    End Function

    Private Shared Function NewItem(row As DataRow, table As Integer) As BasicTELSAVIAItem
        ' ID and TELSAVIACode go through DirectCast, so a DBNull there throws
        ' InvalidCastException. First and Last go through ToString, where DBNull gives an empty
        ' string.
        Dim item As New BasicTELSAVIAItem With {
            .ID = DirectCast(row("ID"), Integer),
            .Table = table,
            .First = row("First").ToString(),
            .Last = row("Last").ToString(),
            .Code = DirectCast(row("TELSAVIACode"), String)
        }
        Return item
    End Function
End Class
