Imports System.Reflection
Imports TELSAVIA.Utils

''' <summary>
''' The host program's lock (&amp;H8250) and unlock (&amp;H87B0) window messages.
''' </summary>
Public Class LockTests
    ''' <summary>
    ''' Puts a window message in the form's queue, as the host program posts it.
    ''' </summary>
    Private Shared Sub Post(form As Form, message As Integer)
        ' Reflection reaches the WinForms assembly's non-public platform class so that the message
        ' goes into the form's queue through its PostMessage. The message is not handed to the
        ' form by a direct call. The integer is converted to the internal Msg enum so that the
        ' argument types match the signature passed to GetMethod.
        Dim platform = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim msgType = GetType(Form).Assembly.GetType("System.Windows.Forms.Msg")
        platform.GetMethod("PostMessage", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(IntPtr), msgType, GetType(IntPtr), GetType(IntPtr)}, Nothing).
            Invoke(Nothing, {form.Handle, [Enum].ToObject(msgType, message), IntPtr.Zero, IntPtr.Zero})
    End Sub

    ''' <summary>
    ''' The variables declared here are filled only inside the splash callback. That callback runs
    ''' while the form is locked, so they record the locked state. The checks after WaitUntil then
    ''' compare it with the state after the unlock.
    ''' </summary>
    Private Shared Sub LockAndUnlock(main As Form)
        Dim place = main.Location
        Dim hidden As Point
        Dim splashSize As Size
        Dim splashPlace As Point
        ' The callback reads where the main form was moved and the splash's bounds, then posts the
        ' unlock itself. The unlock therefore comes only after the splash has been seen.
        Ui.WhenShown(Of LockScreenHelper.LockSplash)(Sub(splash)
                                                         hidden = main.Location
                                                         splashSize = splash.Size
                                                         splashPlace = splash.Location
                                                         Post(main, &H87B0)
                                                     End Sub)
        ' An unlock may come before any lock, and the lock message again while locked.
        Post(main, &H87B0)
        ' The second lock arrives while already locked. The final check, that no splash form stays
        ' open, covers what this repeat leaves behind.
        Post(main, &H8250)
        Post(main, &H8250)
        ' splashSize keeps its default zero width until the callback runs. The wait ends only once
        ' the splash was shown and the form is back at its starting place.
        Ui.WaitUntil(Function() splashSize.Width > 0 AndAlso main.Location = place)
        ' Hidden means moved far off-screen, past -10000 on both axes, not minimised or closed.
        Assert.True(hidden.X < -10000 AndAlso hidden.Y < -10000)
        Assert.True(splashPlace.X >= 0 AndAlso splashPlace.Y >= 0, $"splash at {splashPlace}")
        ' The splash must cover at least the main form's full size.
        Assert.True(splashSize.Width >= main.Width AndAlso splashSize.Height >= main.Height)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is LockScreenHelper.LockSplash)
    End Sub

    <Fact>
    Public Sub LockHidesTelsaviaBehindTheSplashAndUnlockPutsItBack()
        Ui.Run(Sub()
                   Using database As New Database
                       LockAndUnlock(StartMain(database))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub LockHidesTheMonitorBehindTheSplashAndUnlockPutsItBack()
        Ui.Run(Sub() LockAndUnlock(StartMonitor()))
    End Sub
End Class
