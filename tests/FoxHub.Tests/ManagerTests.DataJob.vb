Imports System.Windows.Forms
Imports FoxHub
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

Partial Public Class ManagerTests

    ''' <summary>Fills frmDataJob's name, botflow and data fields and presses its OK; returns the warning OK showed, if any.</summary>
    Private Shared Function FillDataJobAndOK(ByVal frm As frmManager, ByVal frmSeen As Form, ByVal strJob As String, ByVal strProject As String, ByVal strData As String) As String
        ' The layout engine is read by reflection through menmFLAGS, and its Control lookup by
        ' name gives the three text boxes that are filled before OK.
        Dim objLayout As Object = GetType(frmDataJob).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
        objLayout.Control("txtName").Text = strJob
        objLayout.Control("txtProject").Text = strProject
        objLayout.Control("txtData").Text = strData
        ' Only the first message box text is kept. Nothing after the call means OK showed no
        ' message, which callers turn into "" for their assertions.
        Dim strMessage As String = Nothing
        ' HandleOKClick is invoked directly with no arguments. Any message box it raises is handed
        ' to the callback and closed, so the test never blocks on it.
        WithModalsClosed(frm, Sub() GetType(frmDataJob).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing),
                         Sub(frmMsg) If strMessage Is Nothing Then strMessage = MessageText(frmMsg))
        Return strMessage
    End Function

    ''' <summary>
    ''' Reads the jobs back through the manager's config object into a fresh collection, so the
    ''' check is on what was stored. Single fails the test unless exactly one job has this name,
    ''' which the random suffix makes likely.
    ''' </summary>
    Private Shared Function StoredJob(ByVal frm As frmManager, ByVal strJob As String) As DraroRa.CJob
        Dim objStored As New DraroRa.CJobs
        Assert.True(GetMember(frm, "mobjMgrConfig").ReadJobs(objStored))
        Return objStored.Values.Single(Function(j) j.JobName = strJob)
    End Function

    ''' <summary>Add in the Jobs view's popup, data job picked in frmJobType: frmDataJob's OK on an Access table (file!table) stores the job with that data path.</summary>
    <Fact>
    Public Sub JobsViewAddsADataJobOnAnAccessTable()
        Using frm As frmManager = StartHubBehindLicence()
            ' Six hex characters of a new GUID keep the job name, and the .mdb named after it,
            ' unique per run, for example "Data 3f9a1c".
            Dim strJob As String = "Data " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), strJob & ".mdb")
            ' The empty database gets an Orders table and is closed again, so "file!Orders" names
            ' a real table the hub can open.
            FOXCore.CCorePrep.CreateEmptyDatabase(strFile)
            Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
            objDB.Execute("CREATE TABLE Orders (Customer VARCHAR(20))")
            objDB.Close()
            Dim strProject As String = NewProject(strJob).FullPath
            ' Switches to the Jobs view and pumps messages, so its popup exists before the Add
            ' item is clicked.
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.JobScreen)
            Pump()
            Dim strMessage As String = Nothing
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupJobsAdd"),
                             Sub(frmSeen)
                                 If TypeOf frmSeen Is frmJobType Then
                                     ' The data job is picked only while the type picker has no
                                     ' result yet, so a form that has already answered is not
                                     ' clicked again.
                                     If frmSeen.DialogResult = DialogResult.None Then GetType(frmJobType).GetMethod("lblDataJob_Click", menmFLAGS).Invoke(frmSeen, {frmSeen, EventArgs.Empty})
                                 ElseIf TypeOf frmSeen Is frmDataJob Then
                                     ' If(..., "") turns "no warning" into "". The assertion below
                                     ' can then tell a silent OK from frmDataJob never showing,
                                     ' when strMessage stays Nothing.
                                     If strMessage Is Nothing Then strMessage = If(FillDataJobAndOK(frm, frmSeen, strJob, strProject, strFile & "!Orders"), "")
                                 End If
                             End Sub)
            Assert.Equal("", strMessage)
            Assert.Equal(strFile & "!Orders", StoredJob(frm, strJob).FullDatabasePath)
        End Using
    End Sub

    ''' <summary>Edit in the Jobs view's popup on a data job: the dBase file given in frmDataJob replaces its stored data path.</summary>
    <Fact>
    Public Sub JobsViewEditStoresADataJobsNewFile()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "DataEdit " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            ' Spaces are removed for the file name. The file only has to exist, so it is written
            ' empty.
            Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), strJob.Replace(" ", "") & ".dbf")
            IO.File.WriteAllText(strFile, "")
            ' The job is seeded with an Access path, "old.mdb!Orders", so the assertion can see
            ' the edit replace it with the .dbf path.
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "old.mdb!Orders", Nothing, objProject, New List(Of Integer), genmMgrJobType.DATA_JOB, genmDataSourceType.dstAccess, "", -1)
            ' The job is selected first so the Edit item of the popup acts on it.
            SelectJob(frm, strJob)
            Dim strMessage As String = Nothing
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupJobsEdit"),
                             Sub(frmSeen)
                                 ' As in the add test, "" stands for an OK with no warning and
                                 ' Nothing for a dialog that never appeared.
                                 If TypeOf frmSeen Is frmDataJob AndAlso strMessage Is Nothing Then strMessage = If(FillDataJobAndOK(frm, frmSeen, strJob, objProject.FullPath, strFile), "")
                             End Sub)
            Assert.Equal("", strMessage)
            ' The stored path is the bare .dbf path, with no "!table" part.
            Assert.Equal(strFile, StoredJob(frm, strJob).FullDatabasePath)
        End Using
    End Sub
End Class
