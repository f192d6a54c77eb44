Namespace My.Resources

    ''' <summary>The part's resources (My Project/Resources.resx).</summary>
    Friend Module Resources
        Private mobjResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If mobjResourceManager Is Nothing Then
                    mobjResourceManager = New Global.System.Resources.ResourceManager("FOXTarget.Resources", GetType(Resources).Assembly)
                End If
                Return mobjResourceManager
            End Get
        End Property

        Friend ReadOnly Property REPORTICON_LOGOLARGE As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("REPORTICON_LOGOLARGE"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
