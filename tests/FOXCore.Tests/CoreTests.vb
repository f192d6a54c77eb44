Imports System.IO
Imports FOXCore
Imports FOXEnum
Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Covers FOXCore's users, credentials and variables. The user test prepares the core databases in
''' a temporary folder, writes two Users rows through DAO, and reads them back through CUsers and
''' AppSecurity. The credential tests check that a password is stored only in encrypted form and
''' that a credential without an encryption object refuses both setting and validating. The
''' variables test checks typed values, case-insensitive names and the rules for renaming.
''' </summary>
Public Class CoreTests

    ''' <summary>
    ''' Each call returns a new, empty folder named with a fresh GUID. Nothing removes it
    ''' afterwards.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    <Fact>
    Public Sub UsersReadsAUserFromTheConfigurationFile()
        Dim strFolder As String = NewFolder()
        Dim strConfig As String = Path.Combine(strFolder, "FTConfiguration.mdb")
        Assert.True(New CCorePrep().PrepAllCoreFiles(strConfig, Path.Combine(strFolder, "FTGlobals.mdb"), Path.Combine(strFolder, "FTSystem.mdb"), ""))
        Dim strAccessCode As String
        Using objEncryption As New FOXEncryption.CAESEncryption
            ' The encrypted password comes first and the remaining pipe-separated fields are read
            ' into the flags asserted below. Alice is given an empty access code.
            strAccessCode = objEncryption.Encrypt("s3cret") & "|2|{USER-GUID}|{DOCS-GUID}|0|1|0|0|1"
        End Using
        Dim objDB As Database = New DBEngine().OpenDatabase(strConfig)
        Dim rst As Recordset = objDB.OpenRecordset("Users", RecordsetTypeEnum.dbOpenTable)
        rst.AddNew() : rst.Fields("Username").Value = "Bob" : rst.Fields("ProfileType").Value = 3 : rst.Fields("AccessCode").Value = strAccessCode : rst.Update()
        rst.AddNew() : rst.Fields("Username").Value = "Alice" : rst.Fields("ProfileType").Value = 1 : rst.Fields("AccessCode").Value = "" : rst.Update()
        rst.Close() : objDB.Close()

        Dim objUsers As New CUsers
        objUsers.Core = New CCore
        ' UserCfgPath is the folder, not the file. ReadUser finds FTConfiguration.mdb inside it.
        objUsers.UserCfgPath = strFolder
        ' ReadUser takes a profile ID. Bob, as the first row added, has ID 1.
        Assert.True(objUsers.ReadUser(1))
        With objUsers.CurrentUser
            ' The stored "Bob" comes back lower-cased. The password comes back decrypted.
            Assert.Equal("bob", .UserName)
            Assert.Equal(1, .ProfileID)
            Assert.Equal(3, .ProfileType)
            Assert.Equal("s3cret", .Password)
            Assert.Equal("{USER-GUID}", .UserGUID)
            Assert.True(.Locked)
            Assert.False(.Disabled)
            Assert.True(.CannotChangePassword)
        End With
        ' The lookup ignores case: "ALICE" finds the second row, ID 2.
        Assert.Equal(2, New CCore().AppSecurity.GetProfileIDFromUsername(strConfig, "ALICE"))
        ' Alice exists but has an empty access code, and ID 7 has no row, so both reads fail.
        Assert.False(objUsers.ReadUser(2))
        Assert.False(objUsers.ReadUser(7))
    End Sub

    <Fact>
    Public Sub CredentialKeepsItsPasswordEncrypted()
        Dim objCredentials As New CCredentials
        Dim objCredential As CCredential = objCredentials.CreateNewCredentialObject("Mail")
        Assert.True(objCredential.SetPassword("pa55"))
        objCredentials.AddCredentialByObject(objCredential)

        ' The name lookup ignores case. The stored value differs from the plain text but decrypts
        ' with a fresh CCore's Encryption, so both objects use the same key.
        Dim objStored As CCredential = objCredentials.CredentialByName("MAIL")
        Assert.NotEqual("pa55", objStored.Password)
        Assert.Equal("pa55", New CCore().Encryption.Decrypt(objStored.Password))
        Assert.True(objStored.ValidatePassword("pa55"))
        Assert.False(objStored.ValidatePassword("other"))
    End Sub

    <Fact>
    Public Sub ACredentialWithoutEncryptionNeitherStoresNorAcceptsAPassword()
        Dim objCredential As CCredential = New CCredentials().CreateNewCredentialObject("Mail")
        Assert.True(objCredential.SetPassword("pa55"))
        ' With the encryption object removed, SetPassword returns False even though a password was
        ' set earlier, and ValidatePassword refuses.
        objCredential.Encryption = Nothing
        Assert.False(objCredential.SetPassword("new"))
        Assert.False(objCredential.ValidatePassword("other"))
    End Sub

    <Fact>
    Public Sub VariablesKeepTypedValues()
        Dim objDirty As New CDirty
        Dim objVariables As New CVariables
        objVariables.Dirty = objDirty
        objVariables.Publish = New CPublish
        Assert.True(objVariables.AddVariableByName("Total", genmVariableDataType.gintVTypeNumber, genmLanguage.emLNG_Default, "42"))
        ' A second name that differs only in case is refused, leaving Count at 1 below.
        Assert.False(objVariables.AddVariableByName("total", genmVariableDataType.gintVTypeText, genmLanguage.emLNG_Default, "x"))
        Assert.True(objDirty.Dirty)
        ' The value is set as text and comes back as the number 7, following the variable's Number
        ' type.
        Assert.True(objVariables.SetVariableValue("Total", "7"))
        Assert.Equal(7, CInt(objVariables.RetrieveVariableValue("Total")))
        Assert.Equal(1, objVariables.Count)

        ' A rename onto a name already in use keeps both variables; a rename in case only goes through.
        Assert.True(objVariables.AddVariableByName("Name", genmVariableDataType.gintVTypeText, genmLanguage.emLNG_Default, "Ann"))
        ' The new value is also 7, so this assertion only shows that Total survived under its old
        ' name. It does not show that the value was kept.
        objVariables.UpdateVariable("Total", "name", genmVariableDataType.gintVTypeNumber, "7", "", genmLanguage.emLNG_Default)
        Assert.Equal(7, CInt(objVariables.RetrieveVariableValue("Total")))
        Assert.Equal("Ann", CStr(objVariables.RetrieveVariableValue("Name")))
        ' Changing only the case renames the same variable, which is still found as "total". Count
        ' stays at 2.
        objVariables.UpdateVariable("Total", "TOTAL", genmVariableDataType.gintVTypeNumber, "8", "", genmLanguage.emLNG_Default)
        Assert.Equal("TOTAL", objVariables.Variable("total").Name)
        Assert.Equal(2, objVariables.Count)
    End Sub
End Class
