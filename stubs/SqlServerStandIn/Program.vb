' Stand-in for the host program's SQL Server database: listens on 127.0.0.1 at the port given,
' loads its tables from the data file given (a copy of Data.xml beside this file) and writes
' what the clients change back to that file. Port 0 takes a free port; the port taken is
' printed. Each procedure call is printed with its parameters.
' Usage: SqlServerStandIn.exe <port> <data file>
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("Usage: SqlServerStandIn.exe <port> <data file>")
            Return 2
        End If
        Dim procedures As New Procedures(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{CType(listener.LocalEndpoint, IPEndPoint).Port}")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub()
                                         Try
                                             Using client
                                                 Call New TdsConnection(client, procedures).Run()
                                             End Using
                                         Catch ex As Exception
                                             Console.Error.WriteLine(ex.Message)
                                         End Try
                                     End Sub) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function
End Module
