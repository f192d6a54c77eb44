Namespace My.Resources

    ''' <summary>The part's resources (My Project/Resources.resx).</summary>
    Friend Module Resources
        Private mobjResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If mobjResourceManager Is Nothing Then
                    mobjResourceManager = New Global.System.Resources.ResourceManager("FOXLicenseControls.Resources", GetType(Resources).Assembly)
                End If
                Return mobjResourceManager
            End Get
        End Property
    End Module
End Namespace
