Namespace My

    ''' <summary>
    ''' Starts the program with FrmTelsaviaMonitor as its main form, the form's default instance.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TELSAVIAMonitor.FrmTelsaviaMonitor
        End Sub
    End Class
End Namespace
