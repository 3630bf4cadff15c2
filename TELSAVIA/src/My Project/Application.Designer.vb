Namespace My

    ''' <summary>
    ''' Starts the program with FrmTELSAVIA as its main form, the form's default instance.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TELSAVIA.FrmTELSAVIA
        End Sub
    End Class
End Namespace
