' Stand-in for the TELSAVIA door keypad: it plays the keypad from its own state on the far end of
' a pseudo-terminal pair whose near end TELSAVIA opens as its serial port, made with
'   socat pty,raw,echo=0,link=/dev/ttyS_COM1 pty,raw,echo=0,link=/tmp/keypad
' Each command is ESC, a letter, its argument bytes and a newline; each answer ends in "$".
' Each line typed on standard input is entered on the keypad key by key: its keys, then "O".
' Usage: Keypad.exe <far end of the pair>
Imports System.IO
Imports System.Text
Imports System.Threading

Module Keypad
    Private ReadOnly Codes As New List(Of String)
    Private ReadOnly Settings As New Dictionary(Of String, String)
    Private _serialNumber As String = String.Empty
    Private _output As FileStream
    Private ReadOnly OutputLock As New Object

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("Usage: Keypad.exe <far end of the pair>")
            Return 2
        End If
        Dim input As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        _output = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Call New Thread(Sub() Serve(input)) With {.IsBackground = True}.Start()
        Console.WriteLine($"Keypad stand-in on {args(0)}: type a code and Enter to enter it on the keypad.")
        Do
            Dim line = Console.ReadLine()
            If line Is Nothing Then
                Thread.Sleep(Timeout.Infinite)
            ElseIf line.Trim() <> String.Empty Then
                ' A keypad sends each key as it is pressed.
                For Each key In line.Trim() & "O"
                    Send(key)
                    Thread.Sleep(150)
                Next
            End If
        Loop
    End Function

    Private Sub Send(text As String)
        Dim bytes = Encoding.ASCII.GetBytes(text)
        SyncLock OutputLock
            _output.Write(bytes, 0, bytes.Length)
            _output.Flush()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads each command by its own length, since argument bytes may be a newline or zero.
    ''' </summary>
    Private Sub Serve(input As Stream)
        Do
            If input.ReadByte() <> 27 Then Continue Do
            Dim command = ChrW(input.ReadByte())
            Dim answer = "OK"
            Select Case command
                Case "V"c
                    answer = "05/14/2019"
                Case "Y"c
                    answer = If(_serialNumber = String.Empty, "hello", _serialNumber)
                Case "W"c
                    _serialNumber = ReadLine(input)
                Case "Z"c
                    answer = "KP2500"
                Case "N"c
                    answer = Codes.Count.ToString()
                Case "U"c
                    Dim mode = ChrW(input.ReadByte())
                    If mode = "C"c Then Codes.Clear()
                    Codes.Add(ReadLine(input))
                Case "D"c
                    answer = String.Concat(Codes)
                Case "B"c, "G"c, "L"c, "T"c, "M"c
                    Settings(command) = input.ReadByte().ToString()
                Case "R"c
                    Dim relay = ChrW(input.ReadByte())
                    Settings("R" & relay) = $"{input.ReadByte()},{input.ReadByte()}"
            End Select
            If command <> "W"c AndAlso command <> "U"c Then input.ReadByte() ' the newline
            Console.WriteLine($"{command}: {answer}")
            Send(answer & "$")
        Loop
    End Sub

    Private Function ReadLine(input As Stream) As String
        Dim text As New StringBuilder
        Do
            Dim b = input.ReadByte()
            If b = 10 OrElse b = -1 Then Return text.ToString()
            text.Append(ChrW(b))
        Loop
    End Function
End Module
