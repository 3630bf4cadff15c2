' Stand-in for SQL Server: the stored procedures that TELSAVIA calls, run on the tables of a
' DataSet. Nothing else is served: an unknown procedure gets SQL Server's error 2812.

Friend NotInheritable Class Procedures
    ''' <summary>
    ''' Serves stored procedure calls by name from the tables of an in-memory DataSet, which the
    ''' constructor fills from an XML data file. Run locks the DataSet and dispatches through
    ''' RunProcedure. When anything changed, it accepts the changes and rewrites the whole file. A
    ''' procedure that returns nothing gives an empty list. Lookups go through Rows, Select_ and
    ''' Same, and new rows take their IDs from NextID.
    ''' </summary>
    Private ReadOnly _data As New DataSet("Zalnevel")
    Private ReadOnly _dataFile As String

    ''' <summary>
    ''' Builds the tables with their column types, then reads the rows of the data file, where
    ''' each change is written back.
    ''' </summary>
    Public Sub New(dataFile As String)
        _dataFile = dataFile
        AddTable("Properties", "Name", "Value")
        AddTable("Schools", "SchoolID:I", "SchoolName")
        AddTable("OptionsDefault", "OptionsDefaultID:I", "Description")
        AddTable("OptionsSchool", "SchoolID:I", "OptionsDefaultID:I", "Value")
        AddTable("Settings", "MachineName", "SettingKey", "SettingValue")
        AddTable("People", "ID:I", "SchoolID:I", "WhichTable:I", "First", "Last", "TELSAVIACode", "Hidden:B", "Active:B")
        AddTable("Codes", "ID:I", "SchoolID:I", "Table:I", "First", "Last", "TELSAVIACode", "Restrict:B")
        AddTable("ExtrasData", "ExtraDataID:I", "ExtraID:I", "RecordType:I", "SchoolID:I", "KeyValue", "Data1", "Data2")
        AddTable("Transmitted", "ExtraDataID:I", "RecordID:I", "TELSAVIACode", "RecordSource:I")
        AddTable("EventLog", "EventLogID:I", "Severity:I", "EventType:I", "Component:I", "EventDate:D", "ZalnevelUserID:I", "Computer", "EventMessage", "SchoolID:I")
        _data.ReadXml(dataFile, XmlReadMode.IgnoreSchema)
        _data.AcceptChanges()
    End Sub

    Private Sub AddTable(name As String, ParamArray columns As String())
        Dim table = _data.Tables.Add(name)
        For Each column In columns
            Dim parts = column.Split(":"c)
            Dim type = GetType(String)
            If parts.Length > 1 Then type = If(parts(1) = "I", GetType(Integer), If(parts(1) = "B", GetType(Boolean), GetType(Date)))
            table.Columns.Add(parts(0), type)
        Next
    End Sub

    ''' <summary>
    ''' The one SQL text TELSAVIA sends: the database's VER extended property.
    ''' </summary>
    Public Function RunBatch(text As String) As List(Of DataTable)
        If Not text.Contains("fn_listextendedproperty('VER'") Then
            ' Any other SQL text fails here with error 102, whereas SQL Server would run it.
            Throw New SqlError(102, 15, 1, "Only the VER extended property query is served by this stand-in.")
        End If
        SyncLock _data
            Return {Result({"value"}, Rows("Properties", Function(r) r("Name").ToString() = "VER").Select(Function(r) New Object() {r("Value")}))}.ToList()
        End SyncLock
    End Function

    Public Function Run(name As String, p As Dictionary(Of String, Object)) As List(Of DataTable)
        SyncLock _data
            Console.WriteLine($"{name} {String.Join(", ", p.Select(Function(kv) $"@{kv.Key}={kv.Value}"))}")
            Dim result = RunProcedure(name, p)
            If _data.HasChanges() Then
                _data.AcceptChanges()
                _data.WriteXml(_dataFile)
            End If
            Return If(result Is Nothing, New List(Of DataTable), New List(Of DataTable) From {result})
        End SyncLock
    End Function

    Private Function RunProcedure(name As String, p As Dictionary(Of String, Object)) As DataTable
        Select Case name
            Case "G_Schools_GetInfoBySchoolID"
                Return Select_("Schools", Function(r) Same(r("SchoolID"), p("SchoolID")), "SchoolID", "SchoolName")
            Case "G_OptionsDefault_ID_ByDescription"
                Return Select_("OptionsDefault", Function(r) Same(r("Description"), p("Description")), "OptionsDefaultID")
            Case "G_OptionsSchool_Value_ByDescriptionSchool"
                Dim id = OptionID(p("Description"))
                Return Select_("OptionsSchool", Function(r) Same(r("OptionsDefaultID"), id) AndAlso Same(r("SchoolID"), p("SchoolID")), "Value")
            Case "G_OptionsSchool_BackDoorInsertUpdate"
                Dim row = Upsert("OptionsSchool", Function(r) Same(r("OptionsDefaultID"), p("DefaultOptionID")) AndAlso Same(r("SchoolID"), p("SchoolID")))
                row("SchoolID") = p("SchoolID")
                row("OptionsDefaultID") = p("DefaultOptionID")
                row("Value") = p("Value")
            Case "G_TELSAVIA_ReadSettingsByMachineName"
                Return Select_("Settings", Function(r) Same(r("MachineName"), p("MachineName")), "SettingKey", "SettingValue")
            Case "G_TELSAVIA_SaveSettingsByMachineName", "G_TELSAVIA_SaveMainByMachineName", "G_TELSAVIA_SaveAllByMachineName"
                ' Each parameter is the machine's setting of the same name.
                For Each setting In p.Where(Function(kv) kv.Key <> "MachineName")
                    Dim key = "TELSAVIA_" & setting.Key
                    Dim row = Upsert("Settings", Function(r) Same(r("MachineName"), p("MachineName")) AndAlso Same(r("SettingKey"), key))
                    row("MachineName") = p("MachineName")
                    row("SettingKey") = key
                    row("SettingValue") = setting.Value
                Next
            Case "G_ExtrasData_TELSAVIA_GetSN_School"
                Dim serials = Rows("ExtrasData", Function(r) Same(r("SchoolID"), p("SchoolID"))).Select(Function(r) r("KeyValue").ToString()).Distinct()
                Return Result({"KeyValue"}, serials.Select(Function(s) New Object() {s}))
            Case "G_ExtrasData_TELSAVIA_GetFriendlyName"
                Return Select_("ExtrasData", CurrentExtras(p), "Data1")
            Case "G_ExtrasData_TELSAVIA_SetFriendlyName"
                If String.IsNullOrWhiteSpace(CStr(p("KeyValue"))) Then Return Result({"Result"}, {New Object() {-1}})
                Dim row = Rows("ExtrasData", CurrentExtras(p)).FirstOrDefault()
                If row Is Nothing Then row = AddExtras(160, 0, p("SchoolID"), p("KeyValue"), String.Empty)
                row("Data1") = p("Data1")
                Return Result({"Result"}, {New Object() {row("ExtraDataID")}})
            Case "G_ExtrasData_TELSAVIA_GetExtraDataID"
                Return Select_("ExtrasData", CurrentExtras(p), "ExtraDataID")
            Case "G_ExtrasData_TELSAVIA_Transmit"
                Dim row = AddExtras(p("ExtraID"), p("RecordType"), p("SchoolID"), p("KeyValue"), p("Data2"))
                row("Data1") = p("Data1")
                Return Result({"ExtraDataID"}, {New Object() {row("ExtraDataID")}})
            Case "G_TELSAVIA_Transmitted_DeleteOldTransmittedData"
                For Each row In Rows("Transmitted", Function(r) Same(r("ExtraDataID"), p("ExtraDataID")))
                    row.Delete()
                Next
            Case "G_TELSAVIA_Transmitted_InsertRecord"
                _data.Tables("Transmitted").Rows.Add(p("ExtraDataID"), p("RecordID"), p("TELSAVIACode"), p("RecordSource"))
            Case "G_EventLog_Insert_Identity"
                Dim id = NextID("EventLog", "EventLogID")
                _data.Tables("EventLog").Rows.Add(id, p("Severity"), p("EventType"), p("Component"), p("EventDate"),
                                                  p("ZalnevelUserID"), p("Computer"), p("EventMessage"), p("SchoolID"))
                Return Result({"EventLogID"}, {New Object() {id}})
            Case "G_TELSAVIA_GetInfoBySchoolID"
                Return Select_("People", Function(r) Same(r("SchoolID"), p("SchoolID")) AndAlso IsPersonAsked(r, p),
                               "WhichTable", "ID", "TELSAVIACode", "First", "Last")
            Case "G_TELSAVIA_Codes_GetBySchoolID"
                Return Select_("Codes", Function(r) Same(r("SchoolID"), p("SchoolID")) AndAlso Same(r("Table"), p("Table")),
                               "ID", "First", "Last", "TELSAVIACode", "Restrict")
            Case "G_TELSAVIA_Codes_InsertUpdate"
                Dim row = Rows("Codes", Function(r) Same(r("ID"), p("ID"))).FirstOrDefault()
                If row Is Nothing Then row = _data.Tables("Codes").Rows.Add(NextID("Codes", "ID"))
                For Each column In {"SchoolID", "Table", "First", "Last", "TELSAVIACode", "Restrict"}
                    row(column) = p(column)
                Next
                Return Result({"ID"}, {New Object() {row("ID")}})
            Case "G_TELSAVIA_Codes_Delete"
                For Each row In Rows("Codes", Function(r) Same(r("ID"), p("ID")))
                    row.Delete()
                Next
            Case Else
                Throw New SqlError(2812, 16, 62, $"Could not find stored procedure '{name}'.")
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' WhichTable 1 (account holders) and 2 (students) are accounts, 3 employees, 4 vendors.
    ''' Hidden people come only where asked; EnrolledOnly keeps enrolled students, EmployedOnly
    ''' employed employees (Active).
    ''' </summary>
    Private Shared Function IsPersonAsked(r As DataRow, p As Dictionary(Of String, Object)) As Boolean
        If r("TELSAVIACode").ToString().Trim() = String.Empty Then Return False
        Dim kind = {"", "Accounts", "Accounts", "Employees", "Vendors"}(CInt(r("WhichTable")))
        If Not CBool(p("Include" & kind)) Then Return False
        If CBool(r("Hidden")) AndAlso Not CBool(p("IncludeHidden" & kind)) Then Return False
        If CInt(r("WhichTable")) = 2 AndAlso CBool(p("EnrolledOnly")) AndAlso Not CBool(r("Active")) Then Return False
        If CInt(r("WhichTable")) = 3 AndAlso CBool(p("EmployedOnly")) AndAlso Not CBool(r("Active")) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A keypad's current extras row: the newest for its school and serial number.
    ''' </summary>
    Private Function CurrentExtras(p As Dictionary(Of String, Object)) As Func(Of DataRow, Boolean)
        Dim current = Rows("ExtrasData", Function(r) Same(r("SchoolID"), p("SchoolID")) AndAlso Same(r("KeyValue"), p("KeyValue"))).
            OrderByDescending(Function(r) CInt(r("ExtraDataID"))).FirstOrDefault()
        Return Function(r) r Is current
    End Function

    Private Function AddExtras(extraID As Object, recordType As Object, schoolID As Object, keyValue As Object, data2 As Object) As DataRow
        Return _data.Tables("ExtrasData").Rows.Add(NextID("ExtrasData", "ExtraDataID"), extraID, recordType, schoolID, keyValue, String.Empty, data2)
    End Function

    Private Function OptionID(description As Object) As Object
        Dim row = Rows("OptionsDefault", Function(r) Same(r("Description"), description)).FirstOrDefault()
        Return If(row Is Nothing, DBNull.Value, row("OptionsDefaultID"))
    End Function

    Private Function NextID(table As String, column As String) As Integer
        ' IDs are the current maximum plus one, so after the highest row is deleted its ID is
        ' given out again, which a SQL Server identity column never does.
        Return Rows(table, Function(r) True).Select(Function(r) CInt(r(column))).DefaultIfEmpty(0).Max() + 1
    End Function

    Private Function Rows(table As String, where As Func(Of DataRow, Boolean)) As List(Of DataRow)
        Return _data.Tables(table).Rows.Cast(Of DataRow).Where(where).ToList()
    End Function

    ''' <summary>
    ''' The row that matches, or a new row added to the table.
    ''' </summary>
    Private Function Upsert(table As String, where As Func(Of DataRow, Boolean)) As DataRow
        Dim row = Rows(table, where).FirstOrDefault()
        If row Is Nothing Then
            row = _data.Tables(table).NewRow()
            _data.Tables(table).Rows.Add(row)
        End If
        Return row
    End Function

    Private Function Select_(table As String, where As Func(Of DataRow, Boolean), ParamArray columns As String()) As DataTable
        Dim source = _data.Tables(table)
        Dim result As New DataTable
        For Each column In columns
            result.Columns.Add(column, source.Columns(column).DataType)
        Next
        For Each row In Rows(table, where)
            result.Rows.Add(columns.Select(Function(c) row(c)).ToArray())
        Next
        Return result
    End Function

    Private Shared Function Result(columns As String(), values As IEnumerable(Of Object())) As DataTable
        Dim table As New DataTable
        Dim first = values.FirstOrDefault()
        For i = 0 To columns.Length - 1
            ' Column types come from the first row, so an empty result has only string columns,
            ' unlike SQL Server, which returns the declared types even when no rows come back.
            table.Columns.Add(columns(i), If(first Is Nothing OrElse IsDBNull(first(i)), GetType(String), first(i).GetType()))
        Next
        For Each row In values
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Compares a stored value with a parameter as SQL Server would compare the two (case-
    ''' insensitive text, numbers by value).
    ''' </summary>
    Private Shared Function Same(stored As Object, parameter As Object) As Boolean
        ' Both values are trimmed at both ends, whereas SQL Server ignores only trailing spaces
        ' when it compares text.
        If IsDBNull(stored) OrElse parameter Is Nothing OrElse IsDBNull(parameter) Then Return False
        Return String.Equals(stored.ToString().Trim(), parameter.ToString().Trim(), StringComparison.OrdinalIgnoreCase)
    End Function
End Class
