Imports System.IO
Imports TELSAVIA
Imports TELSAVIA.Utils

''' <summary>
''' Job 11: the support switches on the caption, double-clicked with Ctrl or Alt held (by xdotool,
''' as a user's mouse and keyboard would under Xvfb).
''' </summary>
Public Class SupportTests
    Private Shared Sub DoubleClick(target As Control, key As String)
        Dim point = target.PointToScreen(New Point(target.Width \ 2, target.Height \ 2))
        Using clicks = Process.Start("xdotool", $"mousemove {point.X} {point.Y} keydown {key} click --repeat 2 --delay 80 1 keyup {key}")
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
                           Ui.WhenShown(Of FrmPassword)(Sub(f)
                                                            f.TxtPassword.Text = Constants.KEY
                                                            f.BtnOK.PerformClick()
                                                        End Sub)
                           DoubleClick(main.LblCaption, "ctrl")
                           Ui.WaitUntil(Function() Ui.Messages.Contains("Logging is enabled."))
                           Assert.True(File.Exists(Constants.LogFile))
                           Ui.Answer("Yes")
                           DoubleClick(main.LblCaption, "alt")
                           Ui.WaitUntil(Function() Ui.Messages.Contains("Timeout has been increased to 15 seconds."))
                           Assert.Equal("Do you want to increase the comport timeout to 15 seconds?", Ui.Messages(1))
                           Assert.True(File.Exists(Constants.TimeOutFile))
                       Finally
                           File.Delete(Constants.LogFile)
                           File.Delete(Constants.TimeOutFile)
                       End Try
                   End Using
               End Sub)
    End Sub
End Class
