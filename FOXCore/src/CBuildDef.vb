Imports FOXEnum

''' <summary>
''' How this build of the program was made. Every flag is off unless the program sets it.
''' </summary>
Public Class CBuildDef
    Private menmBuildType As genmFoxtrotBuildType
    Private mblnPreRelease As Boolean
    Private mblnIsAlvitroBuild As Boolean
    Private mblnSingleSeat As Boolean

    Public Property BuildType As genmFoxtrotBuildType
        Get
            Return menmBuildType
        End Get
        Set(ByVal value As genmFoxtrotBuildType)
            menmBuildType = value
        End Set
    End Property

    ''' <summary>
    ''' Always False: this build has no way to skip the licence check, its maintenance check or the logins.
    ''' </summary>
    Public ReadOnly Property IgnoreLicensing As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IgnoreLogins As Boolean
        Get
            Return False
        End Get
    End Property

    Public Property PreRelease As Boolean
        Get
            Return mblnPreRelease
        End Get
        Set(ByVal value As Boolean)
            mblnPreRelease = value
        End Set
    End Property

    Public ReadOnly Property OverrideServerMaintFlag As Boolean
        Get
            Return False
        End Get
    End Property

    Public Property IsAlvitroBuild As Boolean
        Get
            Return mblnIsAlvitroBuild
        End Get
        Set(ByVal value As Boolean)
            mblnIsAlvitroBuild = value
        End Set
    End Property

    Public Property SingleSeat As Boolean
        Get
            Return mblnSingleSeat
        End Get
        Set(ByVal value As Boolean)
            mblnSingleSeat = value
        End Set
    End Property

    ''' <summary>
    ''' The licence and trial settings the starter copies into its globals. Read-only, so no setting
    ''' eases a check: no auto trial, no distributor or demo licence file, and a pre-release build
    ''' applies its expiry, whose date (none set) has passed.
    ''' </summary>
    Public ReadOnly Property ShowPreReleaseMsg As Boolean
        Get
            Return mblnPreRelease
        End Get
    End Property

    Public ReadOnly Property ApplyHardExpirationDate As Boolean
        Get
            Return mblnPreRelease
        End Get
    End Property

    Public ReadOnly Property HardExpirationDate As Date
        Get
            Return Date.MinValue
        End Get
    End Property

    Public ReadOnly Property AllowAutoTrial As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property AutoTrialDays As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property DistributorMode As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DemoMode As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "BuildType=" & menmBuildType.ToString & ", PreRelease=" & mblnPreRelease.ToString & ", SingleSeat=" & mblnSingleSeat.ToString
    End Function
End Class
