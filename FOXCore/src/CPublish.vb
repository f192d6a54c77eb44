''' <summary>
''' The publishing state a project shares with its collections. While LockRequiresPublishingFlag is
''' set, setting RequiresPublishing leaves the flag as it was.
''' </summary>
Public Class CPublish
    Private mblnRequiresPublishing As Boolean
    Private mblnLockRequiresPublishingFlag As Boolean
    Private mintCurrentBotflowID As Integer
    Private mstrHash As String = ""
    Private mstrProjectPath As String = ""
    Private mblnPublishExists As Boolean

    Public Property RequiresPublishing As Boolean
        Get
            Return mblnRequiresPublishing
        End Get
        Set(ByVal value As Boolean)
            If Not mblnLockRequiresPublishingFlag Then mblnRequiresPublishing = value
        End Set
    End Property

    Public Property LockRequiresPublishingFlag As Boolean
        Get
            Return mblnLockRequiresPublishingFlag
        End Get
        Set(ByVal value As Boolean)
            mblnLockRequiresPublishingFlag = value
        End Set
    End Property

    Public Property CurrentBotflowID As Integer
        Get
            Return mintCurrentBotflowID
        End Get
        Set(ByVal value As Integer)
            mintCurrentBotflowID = value
        End Set
    End Property

    ''' <summary>
    ''' Set once the session has first compared the project with the licence's botflows.
    ''' </summary>
    Public Property PublishExists As Boolean
        Get
            Return mblnPublishExists
        End Get
        Set(ByVal value As Boolean)
            mblnPublishExists = value
        End Set
    End Property

    Public Property Hash As String
        Get
            Return mstrHash
        End Get
        Set(ByVal value As String)
            mstrHash = value
        End Set
    End Property

    Public Property ProjectPath As String
        Get
            Return mstrProjectPath
        End Get
        Set(ByVal value As String)
            mstrProjectPath = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the project a new signature, so a published copy no longer matches it.
    ''' </summary>
    Public Sub CreateNewHashID()
        mstrHash = Guid.NewGuid.ToString("N").ToUpper
    End Sub
End Class
