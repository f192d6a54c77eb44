Imports System.IO

''' <summary>
''' A data file that actions write log entries to or clear. FilePath may hold tokens; they are
''' translated through Core, which the caller sets before WriteEntry or Clear.
''' </summary>
<Serializable>
Public Class CFileTemplate
    ''' <summary>
    ''' These fields start as empty strings, so a new template never returns Nothing from its text
    ''' properties. CopyFromFileTemplate overwrites all five of them.
    ''' </summary>
    Private mstrName As String = ""
    Private mstrFilePath As String = ""
    Private mstrDescription As String = ""
    Private mblnLinkedToProject As Boolean
    Private mstrLinkedProject As String = ""
    ''' <summary>
    ''' This field is not serialized. After loading, Core is Nothing until the caller sets it again,
    ''' and ResolvedPath then uses FilePath without translating it.
    ''' </summary>
    <NonSerialized> Private mobjCore As CCore

    Public Property Name As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property

    Public Property FilePath As String
        Get
            Return mstrFilePath
        End Get
        Set(ByVal value As String)
            mstrFilePath = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal value As String)
            mstrDescription = value
        End Set
    End Property

    Public Property LinkedToProject As Boolean
        Get
            Return mblnLinkedToProject
        End Get
        Set(ByVal value As Boolean)
            mblnLinkedToProject = value
        End Set
    End Property

    Public Property LinkedProject As String
        Get
            Return mstrLinkedProject
        End Get
        Set(ByVal value As String)
            mstrLinkedProject = value
        End Set
    End Property

    Public Property Core As CCore
        Get
            Return mobjCore
        End Get
        Set(ByVal value As CCore)
            mobjCore = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the five stored settings but not Core, so the target keeps its own Core. A Nothing
    ''' source leaves the target unchanged.
    ''' </summary>
    Public Sub CopyFromFileTemplate(ByVal objSource As CFileTemplate)
        If objSource Is Nothing Then Exit Sub
        mstrName = objSource.Name
        mstrFilePath = objSource.FilePath
        mstrDescription = objSource.Description
        mblnLinkedToProject = objSource.LinkedToProject
        mstrLinkedProject = objSource.LinkedProject
    End Sub

    ''' <summary>
    ''' Appends one line "time, source, type, message" (tab separated) to the file.
    ''' </summary>
    Public Function WriteEntry(ByVal strSource As String, ByVal strEventType As String, ByVal strMessage As String, ByRef strErrMsg As String) As Boolean
        ' strErrMsg is only assigned on failure; on success it keeps whatever value the caller
        ' passed in. Each call opens the file, appends to it and closes it again, and creates the
        ' file if it does not exist.
        Try
            ' The timestamp is local time in 24-hour form. Tabs inside strSource or strMessage are
            ' written as they are, so they add extra columns to the line.
            File.AppendAllText(ResolvedPath(), Format(Now, "yyyy-MM-dd HH:mm:ss") & vbTab & strSource & vbTab & strEventType & vbTab & strMessage & Environment.NewLine)
            Return True
        Catch ex As Exception
            strErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Empties the file (creating it when missing).
    ''' </summary>
    Public Function Clear() As Boolean
        Try
            ' Writing an empty string truncates an existing file or creates an empty one. Unlike
            ' WriteEntry, a failure here goes to the diagnostic log rather than back to the
            ' caller.
            File.WriteAllText(ResolvedPath(), "")
            Return True
        Catch ex As Exception
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tokens are translated before backslashes are swapped, so backslashes coming from token
    ''' values are converted too. For example, Logs\run.txt becomes Logs/run.txt where the separator
    ''' is '/' and stays as it is on Windows.
    ''' </summary>
    Private Function ResolvedPath() As String
        Dim strPath As String = mstrFilePath
        If mobjCore IsNot Nothing Then strPath = mobjCore.TranslateEntireString(strPath)
        Return strPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function
End Class

''' <summary>
''' The project's data file templates, found by name case-blind. Changes set Dirty and Publish.
''' </summary>
<Serializable>
Public Class CFileTemplates
    Implements IEnumerable
    Implements IDisposable

    Private mlstTemplates As New List(Of CFileTemplate)
    ''' <summary>
    ''' Dirty and Publish are not serialized and must be set again after loading. While they are
    ''' Nothing, changes are still made but are not flagged.
    ''' </summary>
    <NonSerialized> Private mobjDirty As CDirty
    <NonSerialized> Private mobjPublish As CPublish

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(ByVal value As CDirty)
            mobjDirty = value
        End Set
    End Property

    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(ByVal value As CPublish)
            mobjPublish = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstTemplates.Count
        End Get
    End Property

    Public Function FileTemplate(ByVal strName As String) As CFileTemplate
        ' Returns the first template whose name matches ignoring case, or Nothing. For example,
        ' "Log" and "LOG" are the same key.
        Return mlstTemplates.Find(Function(objTemplate) String.Equals(objTemplate.Name, strName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function ItemExistsByKey(ByVal strName As String) As Boolean
        Return FileTemplate(strName) IsNot Nothing
    End Function

    Public Function AddFileTemplateByObject(ByVal objTemplate As CFileTemplate) As Boolean
        ' A name already present in any letter case is refused, which keeps names unique for
        ' FileTemplate lookups.
        If objTemplate Is Nothing OrElse ItemExistsByKey(objTemplate.Name) Then Return False
        mlstTemplates.Add(objTemplate)
        SetChanged()
        Return True
    End Function

    ''' <summary>
    ''' Puts objTemplate in the place of the template named strOldName.
    ''' </summary>
    Public Function Update(ByVal strOldName As String, ByVal objTemplate As CFileTemplate) As Boolean
        ' The replacement takes the old entry's position, so enumeration order is kept. The new
        ' object's name is not compared with the other entries.
        Dim intIndex As Integer = mlstTemplates.FindIndex(Function(objOld) String.Equals(objOld.Name, strOldName, StringComparison.OrdinalIgnoreCase))
        If intIndex < 0 OrElse objTemplate Is Nothing Then Return False
        mlstTemplates(intIndex) = objTemplate
        SetChanged()
        Return True
    End Function

    Public Function DeleteFileTemplate(ByVal strName As String) As Boolean
        Dim objTemplate As CFileTemplate = FileTemplate(strName)
        If objTemplate Is Nothing Then Return False
        mlstTemplates.Remove(objTemplate)
        SetChanged()
        Return True
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstTemplates.GetEnumerator()
    End Function

    ''' <summary>
    ''' Empties the list without calling SetChanged, so the Dirty and RequiresPublishing flags are
    ''' left as they were.
    ''' </summary>
    Public Sub Clear()
        mlstTemplates.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mlstTemplates.Clear()
    End Sub

    Private Sub SetChanged()
        If mobjDirty IsNot Nothing Then mobjDirty.Dirty = True
        If mobjPublish IsNot Nothing Then mobjPublish.RequiresPublishing = True
    End Sub
End Class
