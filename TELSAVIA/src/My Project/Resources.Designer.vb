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
                    resourceMan = New Global.System.Resources.ResourceManager("TELSAVIA.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property


        Friend ReadOnly Property Edit_Add_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Add_icon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit_Forbid_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Forbid_icon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property View_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("View_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Replace_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Replace_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cog2_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cog2_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExitForm_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExitForm_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GreenCheckmark_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GreenCheckmark_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TrashSteelFull_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TrashSteelFull_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property notepad() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("notepad"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Question_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Question_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stop_Light_Yellow_Green_24_n_p() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stop_Light_Yellow_Green_24_n_p"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
