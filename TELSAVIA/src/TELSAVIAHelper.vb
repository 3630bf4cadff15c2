' Checks TELSAVIA codes for duplicates against a shared cache loaded from the database, and
' appends timestamped text to a log file. The first duplicate check loads every code for the given
' school into a shared dictionary, and later checks reuse it. Codes not seen before are added, so
' later items are compared with them too. Clearcodes drops the cache so the next check reloads it.
' Logging writes only to a log file that already exists and is under 48 hours old.
Imports System.Environment
Imports System.IO
Imports TELSAVIA.Utils.Constants
Imports TELSAVIA.Utils

Public NotInheritable Class TELSAVIAHelper
    Private Shared _kescodes As Dictionary(Of String, Integer)

    Public Shared Sub Clearcodes()
        _kescodes = Nothing
    End Sub
    Public Shared Function isTELSAVIACodeDuplicate(item As Utils.BasicTELSAVIAItem, schoolID As Integer) As Boolean
        ' The cache ignores schoolID once it is filled, so call Clearcodes before checking items
        ' for another school.
        If _kescodes Is Nothing Then
            _kescodes = GetCodes(schoolID)
        End If

        Dim ret As Boolean

        ' If the cache holds "A" -> 5, an item with code "A" and ID 7 is a duplicate, ID 5 is not,
        ' and ID 0 is. A negative ID returns False.
        If _kescodes.ContainsKey(item.Code) Then
            If item.ID > 0 Then
                If _kescodes.Item(item.Code) <> item.ID Then
                    ret = True
                End If
            ElseIf item.ID = 0 Then
                ret = True
            End If
        Else
            ' Adding the code here means a second new item with the same code, ID 0, is reported
            ' as a duplicate.
            _kescodes.Add(item.Code, item.ID)
        End If

        Return ret
    End Function
    Private Shared Function GetCodes(schoolID As Integer) As Dictionary(Of String, Integer)
        Dim ids As New Dictionary(Of String, Integer) ' Key = TELSAVIACode; Value = ID (ID = -1 unless WhichTable = 2)

        Using da = New SqlDataAccessLayer
            da.CreateConnection(ConnectionString, Nothing)
            da.Query = "G_TELSAVIA_GetInfoBySchoolID"
            da.AddParameter("@SchoolID", schoolID)
            da.AddParameter("@IncludeAccounts", True)
            da.AddParameter("@IncludeEmployees", True)
            da.AddParameter("@IncludeVendors", True)
            da.AddParameter("@IncludeHiddenAccounts", True)
            da.AddParameter("@IncludeHiddenEmployees", True)
            da.AddParameter("@IncludeHiddenVendors", True)
            ' Every code is loaded, whatever the form's filters, so a code in use by someone who
            ' is not enrolled or employed is still a duplicate.
            da.AddParameter("@EnrolledOnly", False)
            da.AddParameter("@EmployedOnly", False)

            Using dt = da.ExecuteDataTable
                If dt IsNot Nothing Then
                    Dim i As Integer
                    Dim id As Integer
                    Dim kescode As String

                    For i = 0 To dt.Rows.Count - 1 Step 1
                        ' Non-student rows store -1, so any saved item (ID > 0) whose code belongs
                        ' to a non-student counts as a duplicate.
                        If DirectCast(dt.Rows(i).Item("WhichTable"), Integer) = 2 Then ' it's a student
                            id = DirectCast(dt.Rows(i).Item("ID"), Integer)
                        Else
                            id = -1
                        End If
                        kescode = DirectCast(dt.Rows(i).Item("TELSAVIACode"), String)
                        ' The first row for a code keeps its ID, and later rows with that code are
                        ' skipped.
                        If Not ids.ContainsKey(kescode) Then
                            ids.Add(kescode, id)
                        End If
                    Next
                End If
            End Using
        End Using

        Return ids
    End Function
    Private Shared Function WriteLog() As Boolean
        Dim write As Boolean = False
        Try
            If File.Exists(LogFile) Then
                Dim FI As New FileInfo(LogFile)
                ' An old file is deleted and False is returned, so nothing is logged until the
                ' file is created again.
                If Now.Subtract(FI.CreationTime).TotalHours > 48 Then
                    File.Delete(LogFile)
                Else
                    write = True
                End If
            End If
        Catch ex As Exception
            write = False
        End Try

        Return write
    End Function 'WriteLog
    Public Shared Sub WriteToLogFile(text As String)
        If WriteLog() Then
            Try
                ' No line break is added, and any failure is shown to the user rather than thrown.
                My.Computer.FileSystem.WriteAllText(LogFile, String.Format("{0}: {1}", Now, text), True)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
End Class
