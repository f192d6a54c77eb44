Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports FOXCore

''' <summary>
''' The project file: a dictionary of the project's parts by name, written by BinaryFormatter.
''' Tasks and actions are serialized as they are; each other collection is kept as the array of
''' its items and filled back through its Add..ByObject. An item class not marked serializable is
''' kept as its public read/write properties of plain types (CPlainPropertySurrogate).
''' </summary>
Friend Module modProjectFile

    ''' <summary>
    ''' Key under which WriteProject stores the file version number in the dictionary.
    ''' </summary>
    Friend Const gstrFILE_MARK As String = "FOXProject"
    Private Const mintFILE_VERSION As Integer = 1

    ''' <summary>
    ''' Both writing and reading must use a formatter with this surrogate selector, or objects saved
    ''' as plain properties cannot be read back.
    ''' </summary>
    Friend Function NewFormatter() As BinaryFormatter
        Return New BinaryFormatter With {.SurrogateSelector = New CPlainPropertySurrogate}
    End Function

    ''' <summary>
    ''' Every key written here is read back by ReadProject under the same name; a key renamed on one
    ''' side only is lost, or makes the read fail.
    ''' </summary>
    Friend Function WriteProject(ByVal objProject As CProject) As Dictionary(Of String, Object)
        Dim objData As New Dictionary(Of String, Object)
        With objProject
            objData(gstrFILE_MARK) = mintFILE_VERSION
            objData("Properties") = PackProperties(.ProjectProperties)
            objData("IntegrationPackage") = .IntegrationPackage
            ' A fixed three-slot array: ReadProject reads slot 0 as the botflow ID, slot 1 as the
            ' hash and slot 2 as the publishing flag, so the order must not change.
            objData("Publish") = New Object() {.Publish.CurrentBotflowID, .Publish.Hash, .Publish.RequiresPublishing}
            Dim lstTasks As New List(Of CTask)
            ' Tasks are copied in group order, so appending them one by one on read restores the
            ' same order.
            For Each objTask As CTask In .SystemTaskGroup.Tasks
                lstTasks.Add(objTask)
            Next
            objData("Tasks") = lstTasks.ToArray
            ' ReadProject casts this to String() and reads slots 0 to 3, so it needs at least four
            ' names.
            objData("TaskRoles") = .TaskRoleNames
            ' Each collection becomes an Object() of its items; an item class not marked
            ' serializable goes through CPlainPropertySurrogate.
            objData("Variables") = ItemsOf(.Variables)
            objData("Credentials") = ItemsOf(.Credentials)
            objData("LookupLists") = ItemsOf(.LookupLists)
            objData("FileTemplates") = ItemsOf(.FileTemplates)
            objData("LinkedProjects") = ItemsOf(.LinkedProjects)
            objData("EmailAccounts") = ItemsOf(.EmailAccounts)
            objData("EmulatorConnections") = ItemsOf(.EmulatorConnections)
            objData("ExcelConnections") = ItemsOf(.ExcelConnections)
            objData("FTPConnections") = ItemsOf(.FTPConnections)
            objData("PdfConnections") = ItemsOf(.PdfConnections)
            objData("SlackConnections") = ItemsOf(.SlackConnections)
            objData("SQLConnections") = ItemsOf(.SQLConnections)
            objData("NWCConnections") = ItemsOf(.NWCConnections)
        End With
        Return objData
    End Function

    Friend Sub ReadProject(ByVal objProject As CProject, ByVal objData As Dictionary(Of String, Object))
        With objProject
            ' Properties and the integration package are handed over first, before tasks and
            ' collections are added.
            .SetContents(UnpackProperties(CType(objData("Properties"), Object())), CType(objData("IntegrationPackage"), CIntegrationPackage))
            For Each objTask As CTask In CType(objData("Tasks"), CTask())
                ' An empty after-name appends each task; a task whose name is already in the group
                ' is skipped, since the False from AddTaskObj is ignored.
                .SystemTaskGroup.Tasks.AddTaskObj(objTask, "", False)
            Next
            Dim aryPublish() As Object = CType(objData("Publish"), Object())
            .Publish.CurrentBotflowID = CInt(aryPublish(0))
            .Publish.Hash = CStr(aryPublish(1))
            .Publish.RequiresPublishing = CBool(aryPublish(2))
            Dim aryRoles() As String = CType(objData("TaskRoles"), String())
            .SetTaskRoles(aryRoles(0), aryRoles(1), aryRoles(2), aryRoles(3))
            ' Items gives an empty array for a missing key, so a file without this entry adds no
            ' variables and leaves the existing ones in place.
            For Each objItem In Items(objData, "Variables")
                .Variables.AddVariableByObject(objItem, False)
            Next
            For Each objItem In Items(objData, "Credentials")
                .Credentials.AddCredentialByObject(objItem)
            Next
            For Each objItem In Items(objData, "LookupLists")
                .LookupLists.AddLookupListByObject(objItem, False)
            Next
            For Each objItem In Items(objData, "FileTemplates")
                .FileTemplates.AddFileTemplateByObject(objItem)
            Next
            For Each objItem In Items(objData, "LinkedProjects")
                .LinkedProjects.AddLinkedProjectByObject(objItem, False)
            Next
            For Each objItem In Items(objData, "EmailAccounts")
                .EmailAccounts.AddEmailAccountByObject(objItem, False, False)
            Next
            For Each objItem In Items(objData, "EmulatorConnections")
                .EmulatorConnections.AddEmulatorConnectionByObject(objItem)
            Next
            For Each objItem In Items(objData, "ExcelConnections")
                .ExcelConnections.AddExcelConnectionByObject(objItem)
            Next
            For Each objItem In Items(objData, "FTPConnections")
                .FTPConnections.AddFtpConnectionByObject(objItem)
            Next
            For Each objItem In Items(objData, "PdfConnections")
                .PdfConnections.AddPdfConnectionByObject(objItem)
            Next
            For Each objItem In Items(objData, "SlackConnections")
                .SlackConnections.AddSlackConnectionByObject(objItem)
            Next
            For Each objItem In Items(objData, "SQLConnections")
                .SQLConnections.AddSQLConnectionByObject(objItem)
            Next
            For Each objItem In Items(objData, "NWCConnections")
                .NWCConnections.AddNWCConnectionByObject(objItem)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Empties every collection of the project in place, so objects that hold them keep them.
    ''' </summary>
    Friend Sub ClearCollections(ByVal objProject As CProject)
        ' The ?. operator skips any collection that is Nothing; the task group is not emptied
        ' here.
        With objProject
            .Variables?.DeleteAllVariables(False)
            .Credentials?.DeleteAllCredentials()
            .LinkedProjects?.DeleteAllLinkedProjects(False)
            .LookupLists?.Clear()
            .FileTemplates?.Clear()
            .EmailAccounts?.Clear()
            .EmulatorConnections?.Clear()
            .ExcelConnections?.Clear()
            .FTPConnections?.Clear()
            .PdfConnections?.Clear()
            .SlackConnections?.Clear()
            .SQLConnections?.Clear()
            .NWCConnections?.Clear()
        End With
    End Sub

    Private Function ItemsOf(ByVal objCollection As IEnumerable) As Object()
        Dim lstItems As New List(Of Object)
        ' A Nothing collection is saved as an empty array, so reading it back adds nothing.
        If objCollection IsNot Nothing Then
            For Each objItem As Object In objCollection
                lstItems.Add(objItem)
            Next
        End If
        Return lstItems.ToArray
    End Function

    Private Function Items(ByVal objData As Dictionary(Of String, Object), ByVal strKey As String) As Object()
        ' A key that is present but holds something other than Object() makes the CType below
        ' throw InvalidCastException.
        If Not objData.ContainsKey(strKey) Then Return New Object() {}
        Return CType(objData(strKey), Object())
    End Function

    ''' <summary>
    ''' A CProperties as name, value, data type and type arrays.
    ''' </summary>
    Friend Function PackProperties(ByVal objProperties As CProperties) As Object()
        Dim lstNames As New List(Of String), lstValues As New List(Of Object), lstDataTypes As New List(Of Integer), lstTypes As New List(Of Integer)
        For Each objProperty As CProperty In objProperties
            lstNames.Add(objProperty.Name)
            lstValues.Add(objProperty.Value)
            lstDataTypes.Add(CInt(objProperty.DataType))
            lstTypes.Add(CInt(objProperty.PropertyType))
        Next
        ' Four parallel arrays: entry i of each describes the same property, and UnpackProperties
        ' relies on that.
        Return New Object() {lstNames.ToArray, lstValues.ToArray, lstDataTypes.ToArray, lstTypes.ToArray}
    End Function

    Friend Function UnpackProperties(ByVal aryPacked() As Object) As CProperties
        Dim objProperties As New CProperties
        Dim aryNames() As String = CType(aryPacked(0), String())
        Dim aryValues() As Object = CType(aryPacked(1), Object())
        Dim aryDataTypes() As Integer = CType(aryPacked(2), Integer())
        Dim aryTypes() As Integer = CType(aryPacked(3), Integer())
        ' The loop runs over the names array, so the other three arrays must be at least as long.
        For intIndex As Integer = 0 To aryNames.Length - 1
            objProperties.CreateProperty(aryNames(intIndex), CType(aryDataTypes(intIndex), FOXEnum.genmPropertyDataType), CType(aryTypes(intIndex), FOXEnum.genmPropertyType), aryValues(intIndex), Nothing, False)
        Next
        Return objProperties
    End Function

End Module

''' <summary>
''' Serializes an object of a class not marked serializable by its public read/write properties
''' of plain types, and reads it back into a new object of that class.
''' </summary>
Friend Class CPlainPropertySurrogate
    Implements ISurrogateSelector, ISerializationSurrogate

    Private mobjNext As ISurrogateSelector

    Public Sub ChainSelector(ByVal selector As ISurrogateSelector) Implements ISurrogateSelector.ChainSelector
        mobjNext = selector
    End Sub

    Public Function GetNextSelector() As ISurrogateSelector Implements ISurrogateSelector.GetNextSelector
        Return mobjNext
    End Function

    Public Function GetSurrogate(ByVal type As Type, ByVal context As StreamingContext, ByRef selector As ISurrogateSelector) As ISerializationSurrogate Implements ISurrogateSelector.GetSurrogate
        ' Serializable types and interfaces get no surrogate and are formatted in the usual way.
        If type.IsSerializable OrElse type.IsInterface Then Return Nothing
        ' The ByRef selector reports back to the formatter which selector supplied the surrogate.
        selector = Me
        Return Me
    End Function

    Public Sub GetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializationSurrogate.GetObjectData
        ' Only plain properties are saved; fields, object references and collections held by the
        ' object are not written.
        For Each objProperty As PropertyInfo In PlainProperties(obj.GetType)
            info.AddValue(objProperty.Name, objProperty.GetValue(obj, Nothing))
        Next
    End Sub

    Public Function SetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext, ByVal selector As ISurrogateSelector) As Object Implements ISerializationSurrogate.SetObjectData
        ' obj is the uninitialized object the formatter made; a new instance is built through the
        ' class's parameterless constructor, public or not, and returned in its place, so its
        ' defaults apply. A class without such a constructor makes CreateInstance throw
        ' MissingMethodException.
        Dim objNew As Object = Activator.CreateInstance(obj.GetType, True)
        For Each objProperty As PropertyInfo In PlainProperties(obj.GetType)
            Try
                ' GetValue converts the stored value to the property's type.
                objProperty.SetValue(objNew, info.GetValue(objProperty.Name, objProperty.PropertyType), Nothing)
            Catch ex As SerializationException
                ' Not in the file: the property keeps its initial value.
            End Try
        Next
        Return objNew
    End Function

    Private Shared Function PlainProperties(ByVal objType As Type) As List(Of PropertyInfo)
        ' Keeps public instance properties that can be read and written, take no index, and are of
        ' a primitive, enum, String, Date or Decimal type; Nullable and array types are left out.
        Return objType.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(
            Function(objProperty) objProperty.CanRead AndAlso objProperty.CanWrite AndAlso objProperty.GetIndexParameters.Length = 0 AndAlso
                (objProperty.PropertyType.IsPrimitive OrElse objProperty.PropertyType.IsEnum OrElse objProperty.PropertyType Is GetType(String) OrElse
                 objProperty.PropertyType Is GetType(Date) OrElse objProperty.PropertyType Is GetType(Decimal))).ToList
    End Function

End Class
