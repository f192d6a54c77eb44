Imports FOXEnum
Imports FOXDiag
Imports FOXLanguage
Imports FOXWin32.modWin32
Imports System.Windows.Forms
Imports FOXCore.modCoreConversion
Imports FOXConstants.modConstantConversion
Imports System.Reflection

Partial Public Class CCommand

#Region "Add Command Class"
    ''' <summary>
    ''' Undo step for adding deployment buttons. Execute adds every button in the list to the
    ''' package buttons, and Undo deletes the same instances, so repeated undo and redo move the
    ''' same objects in and out.
    ''' </summary>
    Friend Class CDeploymentButton_Add
        Implements ICommand
        Implements IViewsCommand

#Region "Attributes"
        Private mobjProject As CProject
        ''' <summary>
        ''' This is the caller's list, not a copy. Later changes the caller makes to it also change
        ''' what Execute and Undo act on.
        ''' </summary>
        Private mlstDeploymentButtons As List(Of CPackage_Button)
#End Region

#Region "Constructor & Destuctor Code"
        Friend Sub New(ByVal objProject As CProject, ByVal lstDeploymentButtons As List(Of CPackage_Button))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstDeploymentButtons = lstDeploymentButtons

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub
#End Region

#Region "Non Shared Methods "
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemType_AddDeploymentButton

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            Dim objDeploymentButton As CPackage_Button

            ' Buttons are added in list order. An empty list makes the step do nothing, but it
            ' still enters the undo history.
            For Each objDeploymentButton In mlstDeploymentButtons
                mobjProject.IntegrationPackage.PackageButtons.AddButton(objDeploymentButton, True)
            Next

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            Dim objDeploymentButton As CPackage_Button

            ' Removes the same button objects that Execute added, in list order.
            For Each objDeploymentButton In mlstDeploymentButtons
                mobjProject.IntegrationPackage.PackageButtons.DeleteButton(objDeploymentButton, True)
            Next

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub

        ''' <summary>
        ''' The deployment panel is the view refreshed through ItemsViewModified after both Execute
        ''' and Undo.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmViewCenterView_Panels_Deployment

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function

        ''' <summary>
        ''' The selection is the ButtonText of each button in list order, passed with
        ''' ItemsViewModified. An empty list gives an empty selection.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler

            Dim lstSelection As New List(Of String)
            Dim objDeploymentButton As CPackage_Button

            For Each objDeploymentButton In mlstDeploymentButtons
                lstSelection.Add(objDeploymentButton.ButtonText)
            Next

            Return lstSelection

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function
#End Region

    End Class
#End Region

#Region "Delete Command Class"
    ''' <summary>
    ''' Undo step for deleting deployment buttons; it mirrors CDeploymentButton_Add. The button
    ''' objects stay referenced here after deletion, so Undo can hand the same instances back to
    ''' AddButton.
    ''' </summary>
    Friend Class CDeploymentButton_Delete
        Implements ICommand
        Implements IViewsCommand

#Region "Attributes"
        Private mobjProject As CProject
        ''' <summary>
        ''' This is the caller's list, not a copy, as in the add step.
        ''' </summary>
        Private mlstDeploymentButtons As List(Of CPackage_Button)
#End Region

#Region "Constructor & Destuctor Code"
        Friend Sub New(ByVal objProject As CProject, ByVal lstDeploymentButtons As List(Of CPackage_Button))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstDeploymentButtons = lstDeploymentButtons

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub
#End Region

#Region "Non Shared Methods "
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemType_DeleteDeploymentButton

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            Dim objDeploymentButton As CPackage_Button

            For Each objDeploymentButton In mlstDeploymentButtons
                ' Deletes in list order.
                mobjProject.IntegrationPackage.PackageButtons.DeleteButton(objDeploymentButton, True)
            Next

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            Dim objDeploymentButton As CPackage_Button

            For Each objDeploymentButton In mlstDeploymentButtons
                ' Passes the same objects that Execute deleted.
                mobjProject.IntegrationPackage.PackageButtons.AddButton(objDeploymentButton, True)
            Next

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmViewCenterView_Panels_Deployment

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            ' Uses the same selection rule as the add step. The texts stay readable after
            ' deletion, because this class keeps the button objects.
            On Error GoTo ErrorHandler

            Dim lstSelection As New List(Of String)
            Dim objDeploymentButton As CPackage_Button

            For Each objDeploymentButton In mlstDeploymentButtons
                lstSelection.Add(objDeploymentButton.ButtonText)
            Next

            Return lstSelection

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function
#End Region

    End Class
#End Region

#Region "Edit Command Class"
    ''' <summary>
    ''' Undo step for an edit of one deployment button. Undo puts the original values back on the
    ''' live button and a later Execute the edited ones. GetSelection reports the new text after
    ''' Execute, the original text after Undo.
    ''' </summary>
    Friend Class CDeploymentButton_Edit
        Implements ICommand
        Implements IViewsCommand

#Region "Attributes"
        Private mobjProject As CProject
        Private mobjOriginalButton As CPackage_Button
        Private mobjNewButton As CPackage_Button
        Private mstrOriginalButtonGUID As String = ""
        Private mobjEditedButton As CPackage_Button
        ''' <summary>
        ''' Starts empty, so GetSelection before any Execute or Undo returns a single empty string.
        ''' </summary>
        Private mstrSelectionName As String = ""
#End Region

#Region "Constructor & Destuctor Code"
        ''' <summary>
        ''' The original values are read from the live button at construction. The step must
        ''' therefore be created before the new values reach that button.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strOriginalButtonGUID As String, ByVal objNewButton As CPackage_Button)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mstrOriginalButtonGUID = strOriginalButtonGUID
            ' The snapshot is a fresh instance filled by Copy, so it is a separate object from the
            ' live button found by GUID.
            mobjOriginalButton = New CPackage_Button()
            mobjOriginalButton.Copy(objProject.IntegrationPackage.PackageButtons.ItemByGUID(strOriginalButtonGUID))
            ' Kept by reference. Its ButtonText is read when Execute runs, not here.
            mobjNewButton = objNewButton

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub
#End Region

#Region "Non Shared Methods "
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemType_EditDeploymentButton

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            ' Puts back the edited values that Undo replaced, if Undo has run.
            If mobjEditedButton IsNot Nothing Then
                mobjProject.IntegrationPackage.PackageButtons.ItemByGUID(mstrOriginalButtonGUID).Copy(mobjEditedButton)
            End If

            ' CCommand.Execute calls this before RaiseEvents, so the refresh sees the new text.
            mstrSelectionName = mobjNewButton.ButtonText

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            Dim objLiveButton As CPackage_Button = mobjProject.IntegrationPackage.PackageButtons.ItemByGUID(mstrOriginalButtonGUID)

            ' Keeps the edited values for a later Execute, then restores the original values.
            mobjEditedButton = New CPackage_Button()
            mobjEditedButton.Copy(objLiveButton)
            objLiveButton.Copy(mobjOriginalButton)

            ' CCommand.Undo calls this before RaiseEvents, so the refresh sees the original text.
            mstrSelectionName = mobjOriginalButton.ButtonText

            Exit Sub
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmViewCenterView_Panels_Deployment

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler

            Dim lstSelection As New List(Of String)

            ' The list always holds exactly one entry.
            lstSelection.Add(mstrSelectionName)

            Return lstSelection

            Exit Function
ErrorHandler:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
            Resume Next
        End Function
#End Region

    End Class
#End Region

End Class
