'------------------------------------------------------------------------------
' Strongly typed access to My Project/Resources.resx: the images the forms show.
'------------------------------------------------------------------------------

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Registration.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property RENTADEX() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RENTADEX"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RSA() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RSA"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Support() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Support"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property token() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("token"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
