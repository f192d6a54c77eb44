Imports FOXEncryption
Imports FOXEnum
Imports FOXDiag.modDiag
Imports System.Reflection
Imports FOXCore
Imports FOXTechBrowser
Imports FOXClientLicense
Imports LandeZa
Imports IxsaZo
Imports FOXTechPDF
Imports FOXTechSlack
Imports FOXTechFTP
Imports FOXTechSAP
Imports GalvaTor
Imports MibeVik

Partial Public Class CCommand
    Implements IDisposable

#Region "Variables commands"
    Partial Friend Class CVariables_AddMultiple
        Implements CCommand.IViewsCommand

        ''' <summary>
        ''' Holds the variables to add; Execute adds copies of these, and Undo and GetSelection read
        ''' their names, so the names here must stay the ones used in the project.
        ''' </summary>
        Private mobjProject As CProject
        Private mlstVariables As List(Of CVariable)

        'aunque el elemento se ha creado previamente, invocamos a esta rutina para realizar comprobaciones o lanzar modales
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            Dim objNewVariable As CVariable

            For Each objVariable In mlstVariables
                objNewVariable = New CVariable
                'hacemos una copia para evitar la alteración desde fuera del command
                objNewVariable.Copy(objVariable)

                ' Each pass adds a new copy, so running Execute again after Undo adds fresh
                ' objects, and later edits to the project's variables never reach the objects held
                ' in mlstVariables.
                mobjProject.Variables.AddVariableByObject(objNewVariable, True)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            'si hay error al alimentar las propiedades de la variable seguimos, nos quedamos con la variable tal y como esta
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            ' Resume Next continues with the statement after the failing one, so a variable that
            ' fails is logged and the loop goes on with the rest; the error never reaches the
            ' caller.
            Resume Next
        End Sub

        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            For Each objVariable In mlstVariables
                ' Removal is by name only, so Undo depends on each stored name still matching the
                ' variable that Execute added.
                mobjProject.Variables.DeleteVariable(objVariable.Name, False)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'obtenemos la vista multiselección que va a estar activa
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            ' Always the variables view, whatever state the command is in.
            Return genmViewCenterView.genmVIEWCENTERVariables

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function

        'obtenemos la selección sobre la que se van a crear las pestañas y trabajar
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            ' The list is created before the error handler is set, so if the loop fails part way
            ' the names collected so far are still returned.
            Dim lstSelection As List(Of String) = New List(Of String)
            On Error GoTo ErrorHandler

            For Each objVariable In mlstVariables
                lstSelection.Add(objVariable.Name)
            Next

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Clears a set of variables by name and puts their earlier values back on Undo. The values are
    ''' captured once, in the constructor, so Undo restores the state at construction time, not the
    ''' state just before Execute.
    ''' </summary>
    Friend Class CVariables_Clear
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Keyed by variable name. A repeated name in the input makes Add raise; the error is
        ''' logged, execution resumes at the next statement, and the name keeps its first value
        ''' only.
        ''' </summary>
        Private dOldValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        Private lstVariablesToSelect As List(Of String)

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoVarClearMany

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
        Friend Sub New(objProject As CProject, lstrNames As List(Of String))
            On Error GoTo ErrorHandler

            mobjProject = objProject

            Dim objVariable As CVariable

            'seleccionamos las variables a duplicar en el project indicado y nos quedamos con su valor actual
            For Each strName In lstrNames
                objVariable = objProject.Variables.VariableByName(strName)
                dOldValues.Add(strName, objVariable.Value(False))

                objVariable = Nothing
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'definimos cada grupo de variables y su nuevo valor
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            ' The selection list is rebuilt on every Execute and Undo, so GetSelection always
            ' reflects the last action run.
            lstVariablesToSelect = New List(Of String)

            For Each strName In dOldValues.Keys
                mobjProject.Variables.ClearVariable(strName)
                lstVariablesToSelect.Add(strName)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'recuperamos las variables con su valor original
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            lstVariablesToSelect = New List(Of String)

            ' Only the values captured in the constructor come back; they are set by name, so each
            ' variable must still exist under the same name when Undo runs.
            For Each objPair As KeyValuePair(Of String, Object) In dOldValues
                mobjProject.Variables.SetVariableValue(objPair.Key, objPair.Value, True)
                lstVariablesToSelect.Add(objPair.Key)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'obtenemos la vista multiselección que va a estar activa
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmVIEWCENTERVariables

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function

        'obtenemos la selección sobre la que se van a crear las pestañas y trabajar
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ErrorHandler

            ' Returns Nothing until Execute or Undo has run at least once.
            Return lstVariablesToSelect

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Keeps the old and the new state as separate fields, so Execute and Undo can alternate any
    ''' number of times without reading the variable back.
    ''' </summary>
    Friend Class CVariables_Edit
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject

        'preservamos el estado anterior de la variable
        Private mstrOldName As String
        Private mvenmOldVariableType As genmVariableDataType
        Private mobjOldValue As Object
        Private mstrOldNote As String
        Private mvenmOldCulture As genmLanguage

        'preservamos el estado nuevo de la variable
        Private mstrNewName As String
        Private mvenmNewVariableType As genmVariableDataType
        Private mobjNewValue As Object
        Private mstrNewNote As String
        Private mvenmNewCulture As genmLanguage

        Private mstrVariableToSelect As String

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoVarEdit

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
        Friend Sub New(objProject As CProject, strName As String, strNewName As String, venmNewVariableType As genmVariableDataType, objNewValue As Object, strNote As String, venmNewCulture As genmLanguage)
            On Error GoTo ErrorHandler

            mobjProject = objProject

            'preservamos el estado original de la variable en la creación del CCommand
            'para garantizar que el estado siempre es el anterior a editar las propiedades en la clase CVariable,
            Dim objVariable As CVariable = objProject.Variables.VariableByName(strName)

            ' The old name is the lookup key for Execute and the new name is the key for Undo, so
            ' both must be captured here.
            mstrOldName = objVariable.Name
            mvenmOldVariableType = objVariable.DataType
            mobjOldValue = objVariable.Value(False)
            mstrOldNote = objVariable.Notes
            mvenmOldCulture = objVariable.Culture

            objVariable = Nothing

            mstrNewName = strNewName
            mvenmNewVariableType = venmNewVariableType
            mobjNewValue = objNewValue
            mstrNewNote = strNote
            mvenmNewCulture = venmNewCulture

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'editamos la variable, el objVariable se ha actualizado con las propiedades nuevas en UpdateVariable de CVariables
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            ' For a rename from "A" to "B", Execute calls UpdateVariable("A", "B", ...) and Undo
            ' calls UpdateVariable("B", "A", ...) with the old type, value, note and culture.
            mobjProject.Variables.UpdateVariable(mstrOldName, mstrNewName, mvenmNewVariableType, mobjNewValue, mstrNewNote, mvenmNewCulture, True)

            mstrVariableToSelect = mstrNewName

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'reseteamos las propiedades anteriores mediante update variable
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            mobjProject.Variables.UpdateVariable(mstrNewName, mstrOldName, mvenmOldVariableType, mobjOldValue, mstrOldNote, mvenmOldCulture, True)

            mstrVariableToSelect = mstrOldName

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'obtenemos la vista multiselección que va a estar activa
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmVIEWCENTERVariables

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function

        'obtenemos la selección sobre la que se van a crear las pestañas y trabajar
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ErrorHandler

            Return New List(Of String) From {mstrVariableToSelect}

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Keeps copies of the variables to delete, taken in the constructor, so Undo can add them back
    ''' with all their properties.
    ''' </summary>
    Friend Class CVariables_Delete
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        Private mlstVariables As List(Of CVariable)

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoVarDeleteMany

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
        Friend Sub New(objProject As CProject, lstrNames As List(Of String))
            On Error GoTo ErrorHandler
            ' The list is created before any lookup, so the command holds an empty list rather
            ' than Nothing if a lookup fails.
            mlstVariables = New List(Of CVariable)

            mobjProject = objProject

            Dim objVariable As CVariable

            'seleccionamos todas las variables las variables a borrar y nos quedamos con una copia de las mismas para re crearlas en el undo
            For Each strName In lstrNames
                objVariable = New CVariable
                objVariable.Copy(objProject.Variables.VariableByName(strName))

                mlstVariables.Add(objVariable)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'sobreescritura para borrar una variable en concreto, se crea una lista con una única variable
        Friend Sub New(objProject As CProject, strName As String)
            On Error GoTo ErrorHandler
            mlstVariables = New List(Of CVariable)

            mobjProject = objProject

            Dim objVariable As CVariable

            'seleccionamos todas las variables las variables a borrar y nos quedamos con una copia de las mismas para re crearlas en el undo
            objVariable = New CVariable
            objVariable.Copy(objProject.Variables.VariableByName(strName))

            mlstVariables.Add(objVariable)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            For Each objVariable In mlstVariables
                ' Deletes by the stored names, so those names must still match the project's
                ' variables when Execute runs.
                mobjProject.Variables.DeleteVariable(objVariable.Name, False)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            Dim objVariable As CVariable

            For Each objVariable In mlstVariables
                Dim objNewVariable As New CVariable
                'hacemos un objeto temporal nuevo para evitar levantar desde fuera el primer evento cuando se actualice el cls miembro
                'si la variable de esta entreabierta en el viewer, se recargaria con esta linea
                'esta linea es necesaria para destruir la referencia que hay actualmente con el objeto miembro del FOXViewers y FOXViewer
                objNewVariable.Copy(objVariable)

                mobjProject.Variables.AddVariableByObject(objNewVariable, True)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'obtenemos la vista multiselección que va a estar activa
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmVIEWCENTERVariables

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function

        'obtenemos la selección sobre la que se van a crear las pestañas y trabajar
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstSelection As List(Of String) = New List(Of String)
            On Error GoTo ErrorHandler

            For Each objVariable In mlstVariables
                lstSelection.Add(objVariable.Name)
            Next

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
#End Region

#Region "Linked Projects"
    ''' <summary>
    ''' Adds a link to another project and imports that project's items into mobjProject; Undo
    ''' reverses the import first and removes the link afterwards.
    ''' </summary>
    Friend Class CLinkedProjects_Add
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        Private mobjLinkedProject As CLinkedProject

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoLinkedProjAdd

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
        Friend Sub New(objProject As CProject, objLinkedProject As CLinkedProject)
            On Error GoTo ErrorHandler

            mobjProject = objProject

            mobjLinkedProject = objLinkedProject

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'el objeto de enlace se ha creado antes y se ha editado realmente en la interface
        'aquí solamente lo añadimos mediante el comando de import project para que se actualicen los objetos si fuera necesario
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            mobjProject.LinkedProjects.AddLinkedProjectByObject(mobjLinkedProject, True)
            ' The linked project is open only around the import. If the import raises, the error
            ' is logged and execution resumes, so CloseProject still runs.
            mobjLinkedProject.OpenProject()

            ' Nothing from this import object is kept. Undo builds its own CProjectImport from the
            ' same linked project and ImportInfo.
            With New CCommand.CProjectImport(mobjLinkedProject.Project, mobjLinkedProject.ImportInfo, mobjProject, True)
                .Execute()
            End With

            mobjLinkedProject.CloseProject()

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'borramos simplemente los objetos que se han creado
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            mobjLinkedProject.OpenProject()

            With New CCommand.CProjectImport(mobjLinkedProject.Project, mobjLinkedProject.ImportInfo, mobjProject, True)
                .Undo()
            End With

            mobjLinkedProject.CloseProject()

            ' The link is removed only after its imported items have been undone and the linked
            ' project closed again.
            mobjProject.LinkedProjects.DeleteLinkedProject(mobjLinkedProject.Name, True)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'obtenemos la vista multiselección que va a estar activa
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            ' Always the linked projects view, whatever state the command is in.
            Return genmViewCenterView.genmVIEWCENTERLinkedProjects

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function

        'obtenemos la selección sobre la que se van a crear las pestañas y trabajar
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ErrorHandler

            Return New List(Of String) From {mobjLinkedProject.Name}

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Replaces one link with another. Execute undoes the old link's import, runs the new link's
    ''' import, then swaps the two objects in the collection; Undo runs the same steps with old and
    ''' new exchanged.
    ''' </summary>
    Friend Class CLinkedProjects_Edit
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject

        'el proyecto enlazado antiguo
        Private mobjOldLinkedProject As CLinkedProject

        'el proyecto enlazado nuevo
        Private mobjNewLinkedProject As CLinkedProject

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoLinkedProjEdit

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
        Friend Sub New(objProject As CProject, strName As String, objNewLinkedProject As CLinkedProject)
            On Error GoTo ErrorHandler

            mobjProject = objProject

            ' The old link is copied in the constructor, so the command has to be built before the
            ' link in the collection is changed, or the copy would already hold the new settings.
            mobjOldLinkedProject = New CLinkedProject

            'obtenemos una copia del objeto enlazado editado para reaplicarlo
            mobjOldLinkedProject.Copy(objProject.LinkedProjects.LinkedProject(strName))

            mobjNewLinkedProject = objNewLinkedProject

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'actualizamos el objeto con la nueva información del proyecto enlazado
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            'borramos los elementos importados del proyecto anterior
            mobjOldLinkedProject.OpenProject()

            ' The old link's items are removed before the new link's items are imported.
            With New CCommand.CProjectImport(mobjOldLinkedProject.Project, mobjOldLinkedProject.ImportInfo, mobjProject, True)
                .Undo()
            End With

            mobjOldLinkedProject.CloseProject()

            'importamos los elementos del nuevo proyecto enlazado
            mobjNewLinkedProject.OpenProject()

            'volvemos a cargar la información y la actualizamos
            With New CCommand.CProjectImport(mobjNewLinkedProject.Project, mobjNewLinkedProject.ImportInfo, mobjProject, True)
                .Execute()
            End With

            'una vez importados todos los elementos conservando la misma key del proyecto enlazado antiguo
            'permutamos los dos objetos en la colección
            mobjProject.LinkedProjects.DeleteLinkedProject(mobjOldLinkedProject.Name, False)
            ' The swap happens only after the new link's items have been imported.
            mobjProject.LinkedProjects.AddLinkedProjectByObject(mobjNewLinkedProject, True)

            mobjNewLinkedProject.CloseProject()

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'restablecemos el objeto a su estado original
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            'borramos todos los objetos del project del nuevo proyecto enlazado
            mobjNewLinkedProject.OpenProject()

            ' Mirror of Execute: the new link's items go first, then the old link's import runs
            ' again.
            With New CCommand.CProjectImport(mobjNewLinkedProject.Project, mobjNewLinkedProject.ImportInfo, mobjProject, True)
                .Undo()
            End With

            mobjNewLinkedProject.CloseProject()

            'reasignamos los objetos del project del proyecto enlazado antiguo
            mobjOldLinkedProject.OpenProject()

            With New CCommand.CProjectImport(mobjOldLinkedProject.Project, mobjOldLinkedProject.ImportInfo, mobjProject, True)
                .Execute()
            End With

            mobjOldLinkedProject.CloseProject()

            'permutamos los dos objetos en la colección
            mobjProject.LinkedProjects.DeleteLinkedProject(mobjNewLinkedProject.Name, True)
            ' The old link goes back in as the copy taken in the constructor, so the entry
            ' restored is the one captured when the command was built.
            mobjProject.LinkedProjects.AddLinkedProjectByObject(mobjOldLinkedProject, True)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Sub

        'obtenemos la vista multiselección que va a estar activa
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmVIEWCENTERLinkedProjects

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function

        'obtenemos la selección sobre la que se van a crear las pestañas y trabajar
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ErrorHandler

            ' Selection is the new link's name after both Execute and Undo.
            Return New List(Of String) From {mobjNewLinkedProject.Name}

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    Partial Friend Class CLinkedProjects_Delete
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoLinkedProjDelete

            On Error Resume Next
            Exit Function

ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
#End Region

End Class
