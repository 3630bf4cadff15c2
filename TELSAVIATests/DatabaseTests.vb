Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' The rules of the data access and the duplicate check that the code forms rest on.
''' </summary>
Public Class DatabaseTests
    <Fact>
    Public Sub AnUnknownProcedureBecomesADataAccessLayerException()
        Ui.Run(Sub()
                   Using database As New Database
                       Using dal As New SqlDataAccessLayer
                           dal.CreateConnection(Constants.ConnectionString)
                           dal.Query = "G_TELSAVIA_NoSuchProcedure"
                           ' Running a procedure name the server does not know fails inside the
                           ' layer. The layer wraps the SqlException as the InnerException of a
                           ' DataAccessLayerException and keeps the server's text in the message.
                           Dim failure = Assert.Throws(Of DataAccessLayerException)(Function() dal.ExecuteNonQuery())
                           Assert.Contains("Could not find stored procedure 'G_TELSAVIA_NoSuchProcedure'", failure.Message)
                           Assert.Equal(2812, CType(failure.InnerException, SqlClient.SqlException).Number)
                       End Using
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AReaderThatClosesItsConnectionReadsUntilItIsClosed()
        Ui.Run(Sub()
                   Using database As New Database, dal As New SqlDataAccessLayer
                       dal.CreateConnection(Constants.ConnectionString)
                       dal.Query = "G_Schools_GetInfoBySchoolID"
                       dal.AddParameter("@SchoolID", 1)
                       ' With CloseConnection the reader owns the connection, so disposing it at
                       ' End Using closes the connection. The state check after the block relies
                       ' on this.
                       Using reader = dal.ExecuteReader(CommandBehavior.CloseConnection)
                           Assert.True(reader.Read())
                           Assert.Equal("Lincoln Elementary School", reader("SchoolName"))
                       End Using
                       Assert.Equal(ConnectionState.Closed, dal.Connection.State)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ACodeIsADuplicateUnlessItIsTheSameStudentsOwn()
        Ui.Run(Sub()
                   ' The form's filters leave no one out of the check.
                   Dim main = TELSAVIA.My.MyProject.Forms.FrmTELSAVIA
                   main.CkBxEnrolled.Checked = True
                   main.CkBxEmployed.Checked = True
                   Using database As New Database
                       TELSAVIAHelper.Clearcodes()
                       ' 2222 is the student with ID 102, 1111 a person of another kind, 3333 a hidden student.
                       Assert.False(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.ID = 102, .Code = "2222"}, 1))
                       Assert.True(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.ID = 5, .Code = "2222"}, 1))
                       Assert.True(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.ID = 101, .Code = "1111"}, 1))
                       ' With no ID the item matches nobody, so a hidden student's code still
                       ' counts as taken.
                       Assert.True(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.Code = "3333"}, 1))
                       ' A code nobody holds is free the first time. The check then remembers it,
                       ' so asking for 4321 again finds a duplicate.
                       Assert.False(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.Code = "4321"}, 1))
                       Assert.True(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.Code = "4321"}, 1))
                       ' 4444 is a student who is not enrolled, 6666 an employee who is not employed.
                       Assert.True(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.Code = "4444"}, 1))
                       Assert.True(TELSAVIAHelper.isTELSAVIACodeDuplicate(New BasicTELSAVIAItem With {.Code = "6666"}, 1))
                       ' Emptying the remembered codes again keeps 4321 from leaking into the next
                       ' test.
                       TELSAVIAHelper.Clearcodes()
                   End Using
                   ' Never shown, the form is not in Application.OpenForms, so Ui.Run would not
                   ' dispose it. Disposing it here makes the next use of the default instance
                   ' build a fresh form.
                   main.Dispose()
               End Sub)
    End Sub
End Class
