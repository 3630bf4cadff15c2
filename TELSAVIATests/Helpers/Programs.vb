Imports System.IO
Imports TELSAVIA
Imports TELSAVIA.Utils
Imports TELSAVIAMonitor

''' <summary>
''' Starts the two programs' main forms in this process as their launchers would.
''' </summary>
Friend Module Programs
    ''' <summary>
    ''' The main form is the form's default instance, as in the program. Its constructor read this
    ''' test runner's command line, so the three values the host program passes are set as the
    ''' constructor sets them from a right command line.
    ''' </summary>
    Public Function StartMain(database As Database, Optional schoolID As Integer = 1) As FrmTELSAVIA
        Dim main = TELSAVIA.My.MyProject.Forms.FrmTELSAVIA
        Ui.SetField(main, "_closeOnError", 0)
        Ui.SetField(main, "_userId", 7)
        Ui.SetField(main, "_schoolId", schoolID)
        Constants.UserId = 7
        Constants.ConnectionString = database.ConnectionString
        main.Show()
        Return main
    End Function

    ''' <summary>
    ''' Saves this machine's settings with the keypad's port, as Options does.
    ''' </summary>
    Public Function SettingsWithPort(Optional port As String = Keypad.Port) As TELSAVIASettings
        Dim settings As New TELSAVIASettings(1) With {.SerialPort = port}
        settings.SaveSettings()
        Return settings
    End Function

    ''' <summary>
    ''' The monitor as TELSAVIA starts it, with the port and the launch key it passes.
    ''' </summary>
    Public Function StartMonitor() As FrmTelsaviaMonitor
        Dim monitor = TELSAVIAMonitor.My.MyProject.Forms.FrmTelsaviaMonitor
        Ui.SetField(monitor, "_closeOnError", False)
        Ui.SetField(monitor, "_comPort", Keypad.Port)
        monitor.Show()
        Return monitor
    End Function

    ''' <summary>
    ''' What the keypad answers to a command, read through a helper of its own.
    ''' </summary>
    Public Function Ask(command As String) As String
        Using helper As New ComHelper(Keypad.Port)
            helper.OpenTELSAVIAPort()
            Return helper.TransmitToTELSAVIA(command, TransmitUsage.CodeDump)
        End Using
    End Function

    Public ReadOnly Property CodesFile As String = Path.Combine(Paths.Bin, "codes.telsavia")

    ''' <summary>
    ''' Runs a program with Mono tracing its message boxes, and returns the first message it shows.
    ''' </summary>
    Public Function FirstMessage(program As String, arguments As String) As String
        Dim lines As New List(Of String)
        Using run = Paths.StartProcess("mono", $"--trace=M:System.Windows.Forms.MessageBox:Show ""{Path.Combine(Paths.Bin, program)}"" {arguments}", lines)
            Try
                Ui.WaitUntil(Function() Paths.Has(lines, "ENTER: System.Windows.Forms.MessageBox:Show"), 40)
            Finally
                run.Kill()
            End Try
        End Using
        SyncLock lines
            Dim trace = String.Join(vbLf, lines)
            Dim start = trace.IndexOf(":"c, trace.IndexOf("[STRING:", trace.IndexOf("MessageBox:Show (")) + 8) + 1
            Return trace.Substring(start, trace.IndexOf("], [", start) - start)
        End SyncLock
    End Function
End Module
