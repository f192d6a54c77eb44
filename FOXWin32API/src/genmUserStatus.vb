''' <summary>
''' What IsLocalAdmin found out about the current user.
''' </summary>
Public Enum genmUserStatus
    UserStatusUnknown = 0
    UserIsAdmin = 1
    UserIsStandardNoAdmin = 2
End Enum
