Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports TELSAVIA.Utils

''' <summary>
''' Where the built programs, the stand-ins and their data are.
''' </summary>
Friend NotInheritable Class Paths
    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Bin, ".."))

    Public Shared Function StartProcess(fileName As String, arguments As String, lines As List(Of String)) As Process
        Dim info As New ProcessStartInfo(fileName, arguments) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim started = Process.Start(info)
        Dim keep As DataReceivedEventHandler = Sub(sender, e)
                                                   If e.Data Is Nothing Then Return
                                                   SyncLock lines
                                                       lines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        AddHandler started.OutputDataReceived, keep
        AddHandler started.ErrorDataReceived, keep
        started.BeginOutputReadLine()
        started.BeginErrorReadLine()
        Return started
    End Function

    Public Shared Function Has(lines As List(Of String), text As String) As Boolean
        SyncLock lines
            Return lines.Any(Function(l) l.Contains(text))
        End SyncLock
    End Function
End Class

''' <summary>
''' The SQL Server stand-in on a free local port, with a copy of the shipped data, for one test.
''' </summary>
Friend NotInheritable Class Database
    Implements IDisposable

    Private ReadOnly _process As Process
    Private ReadOnly _dataFile As String = Path.GetTempFileName()
    Public ReadOnly Calls As New List(Of String)
    Public ReadOnly ConnectionString As String

    Public Sub New()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        File.Copy(Path.Combine(Paths.Root, "stubs", "SqlServerStandIn", "Data.xml"), _dataFile, True)
        _process = Paths.StartProcess("mono", $"""{Path.Combine(Paths.Bin, "SqlServerStandIn.exe")}"" {port} ""{_dataFile}""", Calls)
        Ui.WaitUntil(Function() Paths.Has(Calls, "listening"))
        ConnectionString = $"Data Source=127.0.0.1,{port};User ID=telsavia;Password=test;Encrypt=False"
        Constants.ConnectionString = ConnectionString
    End Sub

    ''' <summary>
    ''' The calls of a procedure that the stand-in ran, with their parameters.
    ''' </summary>
    Public Function CallsOf(procedure As String) As List(Of String)
        ' The stand-in's output arrives on its own thread: read once it has been quiet a while.
        Ui.WaitUntil(Function()
                         Dim now = Calls.Count
                         Threading.Thread.Sleep(150)
                         Return now = Calls.Count
                     End Function)
        SyncLock Calls
            Return Calls.Where(Function(c) c.StartsWith(procedure & " ")).ToList()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        _process.Kill()
        _process.WaitForExit()
        File.Delete(_dataFile)
    End Sub
End Class

''' <summary>
''' A pseudo-terminal pair whose near end is the serial port /dev/ttyS_COM9, and the keypad
''' stand-in on its far end unless a test plays the keypad itself.
''' </summary>
Friend NotInheritable Class Keypad
    Implements IDisposable

    Public Const Port As String = "/dev/ttyS_COM9"
    Public Const FarEnd As String = "/tmp/telsavia-keypad9"
    Private ReadOnly _socat As Process
    Private ReadOnly _keypad As Process
    Public ReadOnly Log As New List(Of String)

    Public Sub New(Optional withKeypad As Boolean = True)
        File.Delete(Port)
        File.Delete(FarEnd)
        _socat = Paths.StartProcess("socat", $"pty,raw,echo=0,link={Port} pty,raw,echo=0,link={FarEnd}", New List(Of String))
        Ui.WaitUntil(Function() File.Exists(Port) AndAlso File.Exists(FarEnd))
        If withKeypad Then
            _keypad = Paths.StartProcess("mono", $"""{Path.Combine(Paths.Bin, "Keypad.exe")}"" {FarEnd}", Log)
            Ui.WaitUntil(Function() Paths.Has(Log, "Keypad stand-in"))
        End If
    End Sub

    ''' <summary>
    ''' Enters a code on the keypad.
    ''' </summary>
    Public Sub Type(code As String)
        _keypad.StandardInput.WriteLine(code)
        _keypad.StandardInput.Flush()
    End Sub

    ''' <summary>
    ''' Takes the keypad away from the port.
    ''' </summary>
    Public Sub Unplug()
        _socat.Kill()
        _socat.WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each running In {_keypad, _socat}
            If running IsNot Nothing AndAlso Not running.HasExited Then running.Kill()
        Next
        Thread.Sleep(100)
    End Sub
End Class
