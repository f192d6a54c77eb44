''' <summary>
''' The send-input object that FOXTargetTech.CTarget_Helper creates and the session hands its
''' settings to. The files call no input action on it yet.
''' </summary>
Public Class CSendInput

    Private mobjDiag As FOXDiag.CDiag
    Private mobjSessionSettings As FOXCore.CSessionSettings
    Private mobjRunSettings As FOXCore.CRunSettings
    Private mobjAbort As FOXCore.CAbort
    Private mobjEngine_Tokens As FOXTokens.CEngine_Tokens

    ''' <summary>
    ''' Diag is the only property here with a getter; the other four are write-only.
    ''' </summary>
    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: a caller can hand the session settings in but cannot read them back through this
    ''' class.
    ''' </summary>
    Public WriteOnly Property SessionSettings() As FOXCore.CSessionSettings
        Set(ByVal value As FOXCore.CSessionSettings)
            mobjSessionSettings = value
        End Set
    End Property

    Public WriteOnly Property RunSettings() As FOXCore.CRunSettings
        Set(ByVal value As FOXCore.CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    Public WriteOnly Property Abort() As FOXCore.CAbort
        Set(ByVal value As FOXCore.CAbort)
            mobjAbort = value
        End Set
    End Property

    Public WriteOnly Property Engine_Tokens() As FOXTokens.CEngine_Tokens
        Set(ByVal value As FOXTokens.CEngine_Tokens)
            mobjEngine_Tokens = value
        End Set
    End Property

End Class
