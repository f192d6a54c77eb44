Imports System.Reflection
Imports DraroRa
Imports FOXEnum

Partial Public Class CMgrConfig

#Region "Bots"
    ''' <summary>
    ''' True as soon as any stored bot's trimmed computer name equals this machine's name, ignoring
    ''' case, whatever its Windows user. It is False when none matches, when the table is empty or
    ''' when the database cannot be opened.
    ''' </summary>
    Public Function LocalBotExistsForAnyUser() As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsBots As DAO.Recordset = db.OpenRecordset("tblBots", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsBots.EOF
                    If String.Equals(CStr(FieldVal(rsBots, "BotComputerName", "")).Trim, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then Return True
                    rsBots.MoveNext()
                Loop
                Return False
            End Function)
    End Function

    ''' <summary>
    ''' Stores a bot for the computer and Windows user unless one is stored already
    ''' (blnAlreadyExists, intBotID its ID); otherwise intBotID is the new bot's ID.
    ''' </summary>
    Public Function SaveBotToBotsTableAndGetBotID(ByVal strBotComputerName As String, ByVal venmWindowsUser As genmWindowsUser, ByVal strWindowsUsername As String,
                                                  ByRef intBotID As Integer, ByRef blnAlreadyExists As Boolean) As Boolean
        ' Locals carry the results out of the lambda, since Visual Basic does not let a lambda use
        ' ByRef parameters. They stay 0 and False if the database work fails, and are copied to
        ' intBotID and blnAlreadyExists at the end.
        Dim intID As Integer = 0
        Dim blnExists As Boolean = False
        SaveBotToBotsTableAndGetBotID = WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsBots As DAO.Recordset = db.OpenRecordset("tblBots", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsBots.EOF
                    ' A bot matches on all three keys. The computer name and the Windows username
                    ' both ignore case, but only the computer name is trimmed, and a Nothing
                    ' username counts as empty. Example: stored "PC1 ", user 1, "bob" matches a
                    ' call with "pc1", 1, "BOB". A Nothing computer name makes Trim throw, which
                    ' WithDatabase logs and turns into False.
                    If String.Equals(CStr(FieldVal(rsBots, "BotComputerName", "")).Trim, strBotComputerName.Trim, StringComparison.OrdinalIgnoreCase) AndAlso
                       CInt(FieldVal(rsBots, "WindowsUser", 0)) = venmWindowsUser AndAlso
                       String.Equals(CStr(FieldVal(rsBots, "WindowsUsername", "")), If(strWindowsUsername, ""), StringComparison.OrdinalIgnoreCase) Then
                        intID = CInt(rsBots.Fields("BotID").Value)
                        blnExists = True
                        Exit Do
                    End If
                    rsBots.MoveNext()
                Loop
                rsBots.Close()
                If Not blnExists Then
                    ' The new row stores the name trimmed, so later lookups by the same name,
                    ' padded or not, find it. AddRow returns the ID the database assigns.
                    intID = AddRow(db, "tblBots", "BotID",
                        Sub(rs)
                            rs.Fields("BotComputerName").Value = strBotComputerName.Trim
                            rs.Fields("WindowsUser").Value = CInt(venmWindowsUser)
                            rs.Fields("WindowsUsername").Value = If(strWindowsUsername, "")
                            rs.Fields("Notes").Value = ""
                        End Sub)
                End If
                Return True
            End Function)
        intBotID = intID
        blnAlreadyExists = blnExists
    End Function

    ''' <summary>
    ''' Adds each stored bot that the session's bots lack.
    ''' </summary>
    Public Function ReadBotsFromConfig() As Boolean
        ' With no bots collection to fill, False is returned before the database is opened.
        If mobjBots Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsBots As DAO.Recordset = db.OpenRecordset("tblBots", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsBots.EOF
                    Dim intBotID As Integer = CInt(rsBots.Fields("BotID").Value)
                    ' IDs already in the collection are skipped, so calling this again adds only
                    ' bots stored since the last call. Bots already held are not refreshed from
                    ' their rows.
                    If Not mobjBots.ContainsKey(intBotID) Then
                        Dim objBot As New CBot(CStr(FieldVal(rsBots, "BotComputerName", "")), intBotID)
                        objBot.Diag = mobjDiag
                        objBot.WindowsUser = CInt(FieldVal(rsBots, "WindowsUser", 0))
                        objBot.WindowsUsername = CStr(FieldVal(rsBots, "WindowsUsername", ""))
                        objBot.Notes = CStr(FieldVal(rsBots, "Notes", ""))
                        mobjBots.AddBot(objBot)
                    End If
                    rsBots.MoveNext()
                Loop
                rsBots.Close()
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Writes only Notes of the row whose BotID matches. It returns False when no such row exists
    ''' or the database cannot be opened.
    ''' </summary>
    Public Function UpdateBotNotes(ByVal objBot As CBot) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblBots", "BotID", objBot.BotID, Sub(rs) rs.Fields("Notes").Value = If(objBot.Notes, "")))
    End Function

    ''' <summary>
    ''' Overwrites all four stored values of the bot's row. The computer name goes in as given,
    ''' untrimmed, unlike in SaveBotToBotsTableAndGetBotID.
    ''' </summary>
    Public Function SaveEditedBotValues(ByVal objBot As CBot) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblBots", "BotID", objBot.BotID,
                Sub(rs)
                    rs.Fields("BotComputerName").Value = objBot.BotComputerName
                    rs.Fields("WindowsUser").Value = CInt(objBot.WindowsUser)
                    rs.Fields("WindowsUsername").Value = If(objBot.WindowsUsername, "")
                    rs.Fields("Notes").Value = If(objBot.Notes, "")
                End Sub))
    End Function

    ''' <summary>
    ''' Deletes the bot and the links of jobs and queue items to it.
    ''' </summary>
    Public Function RemoveBot(ByVal objBot As CBot) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                ' Each DeleteRows removes every matching row, not just the first, and all three
                ' run on the same open database.
                DeleteRows(db, "tblBots", "BotID", objBot.BotID)
                DeleteRows(db, "tblJobBots", "BotID", objBot.BotID)
                DeleteRows(db, "tblQueueItemBots", "BotID", objBot.BotID)
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Adds one port row keyed by the bot's ID and name. The new MachinePortID that AddRow returns
    ''' is not kept.
    ''' </summary>
    Public Function AddBotPort(ByVal objBot As CBot) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                AddRow(db, "tblMachinePorts", "MachinePortID",
                    Sub(rs)
                        rs.Fields("BotID").Value = objBot.BotID
                        rs.Fields("BotComputerName").Value = objBot.BotComputerName
                        rs.Fields("PortNumber").Value = objBot.PortNumber
                    End Sub)
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Changes the port of the first tblMachinePorts row for this bot ID only, and returns False
    ''' when the bot has no port row.
    ''' </summary>
    Public Function EditBotPort(ByVal objBot As CBot) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblMachinePorts", "BotID", objBot.BotID, Sub(rs) rs.Fields("PortNumber").Value = objBot.PortNumber))
    End Function

    ''' <summary>
    ''' Removes every port row of this bot ID, and still returns True when there were none.
    ''' </summary>
    Public Function DeleteBotPort(ByVal objBot As CBot) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                DeleteRows(db, "tblMachinePorts", "BotID", objBot.BotID)
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Fills dicPorts: upper-cased computer name to (bot ID to port).
    ''' </summary>
    Public Function ReadMachinePorts(ByVal dicPorts As Dictionary(Of String, Dictionary(Of Integer, Integer))) As Boolean
        If dicPorts Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsPorts As DAO.Recordset = db.OpenRecordset("tblMachinePorts", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsPorts.EOF
                    ' The name key is upper-cased and trimmed, so "pc1" and "PC1 " share one
                    ' entry.
                    Dim strMachine As String = CStr(FieldVal(rsPorts, "BotComputerName", "")).ToUpper.Trim
                    If Not dicPorts.ContainsKey(strMachine) Then dicPorts.Add(strMachine, New Dictionary(Of Integer, Integer))
                    ' The inner indexer assignment lets a later row for the same machine and bot
                    ' ID overwrite the earlier port. Rows ("pc1", 3, 5000) then ("PC1 ", 3, 5001)
                    ' leave dicPorts("PC1")(3) = 5001. Entries already in dicPorts are kept and
                    ' merged with, not cleared.
                    dicPorts(strMachine)(CInt(FieldVal(rsPorts, "BotID", 0))) = CInt(FieldVal(rsPorts, "PortNumber", 0))
                    rsPorts.MoveNext()
                Loop
                rsPorts.Close()
                Return True
            End Function)
    End Function
#End Region

End Class
