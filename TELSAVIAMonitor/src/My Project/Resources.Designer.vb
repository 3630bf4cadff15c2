Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the program's images (blank placeholders).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("TELSAVIAMonitor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property


        Friend ReadOnly Property RedDelete24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RedDelete24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GreenCheckmark_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GreenCheckmark_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExitForm_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExitForm_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EraserPink2_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EraserPink2_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property notepad() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("notepad"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
