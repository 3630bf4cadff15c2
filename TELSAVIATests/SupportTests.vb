Imports System.IO
Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' The support switches on the caption, double-clicked with Ctrl or Alt held (by xdotool,
''' as a user's mouse and keyboard would under Xvfb).
''' </summary>
Public Class SupportTests
    Private Shared Sub DoubleClick(target As Control, key As String)
        ' xdotool works in screen coordinates, so the centre of the control is converted with
        ' PointToScreen.
        Dim point = target.PointToScreen(New Point(target.Width \ 2, target.Height \ 2))
        ' A single xdotool run holds the key down across both clicks, 80 ms apart, so the form
        ' receives real input events with the modifier held instead of a PerformClick.
        Using clicks = Process.Start("xdotool", $"mousemove {point.X} {point.Y} keydown {key} click --repeat 2 --delay 80 1 keyup {key}")
            ' The clicks are finished before the test goes on to wait for their effect.
            Ui.WaitUntil(Function() clicks.HasExited)
        End Using
    End Sub

    <Fact>
    Public Sub CtrlDoubleClickTurnsLoggingOnBehindThePasswordAndAltSetsTheLongTimeout()
        Ui.Run(Sub()
                   Using database As New Database
                       Try
                           Dim main = StartMain(database)
                           Ui.WaitUntil(Function() main.Visible)
                           ' The Ctrl path asks for a password first, and this handler supplies
                           ' the expected key.
                           Ui.WhenShown(Of FrmPassword)(Sub(f)
                                                            f.TxtPassword.Text = Constants.KEY
                                                            f.BtnOK.PerformClick()
                                                        End Sub)
                           DoubleClick(main.LblCaption, "ctrl")
                           Ui.WaitUntil(Function() Ui.Messages.Contains("Logging is enabled."))
                           Assert.True(File.Exists(Constants.LogFile))
                           ' Yes is queued for the Alt prompt. That prompt is Messages(1) because
                           ' the logging notice came first.
                           Ui.Answer("Yes")
                           DoubleClick(main.LblCaption, "alt")
                           Ui.WaitUntil(Function() Ui.Messages.Contains("Timeout has been increased to 15 seconds."))
                           Assert.Equal("Do you want to increase the comport timeout to 15 seconds?", Ui.Messages(1))
                           Assert.True(File.Exists(Constants.TimeOutFile))
                       Finally
                           ' The switch files are removed in Finally, so no later test runs with
                           ' logging or the long timeout.
                           File.Delete(Constants.LogFile)
                           File.Delete(Constants.TimeOutFile)
                       End Try
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SwitchFilesOlderThan48HoursAreDroppedOnTheirNextCheck()
        Ui.Run(Sub()
                   Using pair As New Keypad(withKeypad:=False), helper As New ComHelper(Keypad.Port)
                       Try
                           For Each switchFile In {Constants.LogFile, Constants.TimeOutFile}
                               File.WriteAllText(switchFile, String.Empty)
                               ' Under Mono a file's creation time follows its last write time.
                               File.SetLastWriteTime(switchFile, Date.Now.AddHours(-77))
                           Next
                           Dim started = Date.Now
                           ' Nothing answers on the port, so the transmit times out. The 4.5 to 8
                           ' second window shows the 15-second timeout was not used, because the
                           ' old timeout file was dropped before the wait.
                           Assert.Equal("timedout", helper.TransmitToTELSAVIA(helper.TcBuildDate, TransmitUsage.BuildDate))
                           Assert.InRange((Date.Now - started).TotalSeconds, 4.5, 8)
                           Assert.False(File.Exists(Constants.TimeOutFile))
                           Assert.False(File.Exists(Constants.LogFile))
                       Finally
                           File.Delete(Constants.LogFile)
                           File.Delete(Constants.TimeOutFile)
                       End Try
                   End Using
               End Sub)
    End Sub
End Class
