' Wraps the licensing dialogs (adding or viewing an edition, the editions list, botflows and
' product key features) in a COM-visible class that a host sets up once and then calls. The host
' assigns Diag, License (which also brings its Editions), LanguageEngine and, for activation,
' Core, while the constructor builds the shared image list from the assembly's image resources and
' creates a theme. Each Add/Show/View method creates a form, hands it these shared objects, shows
' it modally under an optional native owner window, then releases the form. Errors are traced
' through Diag when tracing is on and passed to modDiag.MyPrintErr, then execution continues with
' the next statement.
Option Strict On
Option Explicit On
Imports FOXCore
Imports FOXDiag
Imports FOXClientLicense
Imports FOXLanguage
''' <summary>
''' ComClass exposes the public members to COM clients, which is why owner windows arrive as raw
''' handles rather than form objects.
''' </summary>
<Microsoft.VisualBasic.ComClass()> Public Class CFOXLicenseControls
    Implements IDisposable


    ''' <summary>
    ''' Optional; every use is guarded by a Nothing check, so tracing is simply skipped when no Diag
    ''' was assigned.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag = Nothing
    Private mobjLicense As FOXClientLicense.CLicense = Nothing
    ''' <summary>
    ''' Filled once in the constructor and lent to every form; only Dispose clears and disposes it.
    ''' </summary>
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As FOXThemes.CTheme = Nothing
    Private mobjEditions As FOXClientLicense.CEditions = Nothing
    Private mobjLanguage As FOXLanguage.CLanguage = Nothing
    Private mobjCore As FOXCore.CCore = Nothing


    ''' <summary>
    ''' Set at the end of Dispose(Boolean) so that a second call skips all cleanup.
    ''' </summary>
    Private mblnDisposedValue As Boolean			'To determine if Sub Dispose() has ben called


    Public WriteOnly Property Core() As FOXCore.CCore
        Set(value As FOXCore.CCore)
            ' Stored only for ShowBotflows, which passes it to the form in activation mode alone.
            mobjCore = value
        End Set
    End Property

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Property Editions As FOXClientLicense.CEditions
        Get
            Return mobjEditions
        End Get
        Set(value As FOXClientLicense.CEditions)
            mobjEditions = value
        End Set
    End Property

    Public Property LanguageEngine As CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(value As CLanguage)
            mobjLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a non-Nothing license also replaces Editions with the license's own, so if both are
    ''' set, whichever is set last wins; assigning Nothing leaves the current Editions as they were.
    ''' </summary>
    Public Property License As FOXClientLicense.CLicense
        Get
            Return mobjLicense
        End Get
        Set(ByVal value As FOXClientLicense.CLicense)
            mobjLicense = value

            If Not mobjLicense Is Nothing Then
                ' ShowEditions later reads mobjEditions, so the editions list follows the most
                ' recently assigned license.
                mobjEditions = mobjLicense.Editions

            End If 'Not mobjLicense Is Nothing Then

        End Set
    End Property

    Public Sub New()
        Dim objResourceSet As System.Resources.ResourceSet

        Try
            ' Each image resource is added under its resource name, so forms can look images up by
            ' that name.
            mobjMainImageList = New ImageList
            mobjMainImageList.Images.Clear()


            ' The two True arguments let the manager create the set if it is not yet loaded and
            ' fall back to parent cultures, so a culture with no resources of its own still finds
            ' the neutral images.
            objResourceSet = My.Resources.ResourceManager.GetResourceSet(System.Globalization.CultureInfo.CurrentCulture, True, True)
            ' ResourceSet only offers non-generic enumeration; OfType(Of Object) makes it a typed
            ' sequence whose items are DictionaryEntry pairs of name and value.
            For Each objResource In objResourceSet.OfType(Of System.Object)()
                Dim objDictionaryEntry As System.Collections.DictionaryEntry = CType(objResource, System.Collections.DictionaryEntry)

                ' Strings and other non-image resources in the same set are skipped.
                If TypeOf objDictionaryEntry.Value Is System.Drawing.Image Then
                    mobjMainImageList.Images.Add(objDictionaryEntry.Key.ToString(), CType(objDictionaryEntry.Value, System.Drawing.Image))
                End If
            Next objResource

            mobjTheme = New FOXThemes.CTheme
            ' The theme is fixed to the Tronic value here and is never switched again in this
            ' class.
            mobjTheme.SwitchTheme(FOXEnum.genmAppThemes.genmAppTheme_Tronic, True)

        Catch ex As Exception
            ' A failure leaves the object constructed but possibly with a partly filled image list
            ' or no theme; the forms then receive whatever was set.
            Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)

        Finally
            objResourceSet = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Called with True from Dispose(); the False branch exists only to label a call that came from
    ''' finalization.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)
        On Error GoTo errHandler

        ' Runs the cleanup only once, even if Dispose is called again.
        If mblnDisposedValue = False Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    Call mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod)

                    If blnDisposing = True Then
                        Call mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        Call mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If 'If blnDisposing = True then
                End If 'If mobjDiag.IsTraceOn = True Then
            End If 'If Not mobjDiag Is Nothing Then

            ' Images are cleared before the list is disposed, and the field is set to Nothing so
            ' later calls see no list.
            If Not mobjMainImageList Is Nothing Then
                mobjMainImageList.Images.Clear()
                mobjMainImageList.Dispose()
                mobjMainImageList = Nothing
            End If 'Not mobjMainImageList Is Nothing Then

            ' Editions and theme are only dropped, not disposed; License, LanguageEngine and Core
            ' are left untouched because the host assigned them.
            mobjEditions = Nothing
            mobjTheme = Nothing

            ' Trace exit is written before mobjDiag is cleared, because after that line no tracing
            ' is possible.
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then Call mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod)
            End If

            mobjDiag = Nothing
        End If 'mblnDisposedValue = False

        mblnDisposedValue = True
        ' From here any error is ignored, so the final Exit Sub always runs.
        On Error Resume Next

        Exit Sub

errHandler:
        ' Number and text are copied before any call so the values passed on are those of the
        ' failure itself.
        Dim lngER As Int32 = Err.Number
        Dim strER As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        End If

        Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        ' Resume Next continues with the statement after the failing one, so a failing step is
        ' skipped and the rest of the cleanup still runs.
        Resume Next
    End Sub

    'This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)                                   'True for explicitly calling the Dispose(Boolean) function
        ' Tells the runtime not to run a finalizer for this object, since the cleanup has already
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Passing IntPtr.Zero shows the dialog with no explicit owner.
    ''' </summary>
    Public Sub AddEdition(ByVal hwndOwnerWindow As IntPtr)
        Dim objForm As frmEdition = Nothing
        Dim objNativeWindow As System.Windows.Forms.NativeWindow = Nothing
        Dim enmAns As System.Windows.Forms.DialogResult
        Dim objEdition As FOXClientLicense.CEdition = Nothing

        On Error GoTo errHandler

        objForm = New frmEdition
        ' A new blank edition is handed to the form in Add mode, so the form starts with nothing
        ' filled in.
        objEdition = New FOXClientLicense.CEdition

        With objForm
            .Diag = mobjDiag
            .FormMode = FOXEnum.genmFormMode.genmFormMode_Add
            .License = mobjLicense
            .Edition = objEdition
            .MainImageList = mobjMainImageList
            .Theme = mobjTheme
            .LanguageEngine = mobjLanguage

            If hwndOwnerWindow <> IntPtr.Zero Then
                ' AssignHandle wraps the host's raw window handle as an owner window so the dialog
                ' stays above it and is modal to it.
                objNativeWindow = New System.Windows.Forms.NativeWindow()
                objNativeWindow.AssignHandle(hwndOwnerWindow)

                enmAns = .ShowDialog(objNativeWindow)
            Else
                enmAns = .ShowDialog()
            End If 'hwndOwnerWindow <> IntPtr.Zero

        End With 'objForm

        ' From here cleanup errors are ignored, so each release step is attempted even if an
        ' earlier one fails.
        On Error Resume Next
        ' ReleaseHandle detaches the wrapper without destroying the host's window, which this
        ' method does not own.
        If Not objNativeWindow Is Nothing Then objNativeWindow.ReleaseHandle()
        objNativeWindow = Nothing
        If Not objForm Is Nothing Then objForm.Dispose()
        objForm = Nothing
        objEdition = Nothing

        Exit Sub

' After an error, Resume Next continues past the failing statement, so the cleanup block below is
' still reached and the form is disposed.
errHandler:
        Dim lngER As Int32 = Err.Number
        Dim strER As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        End If

        Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        Resume Next
    End Sub
    ''' <summary>
    ''' venmFormMode goes straight to the form's constructor; only the activation mode also receives
    ''' Core.
    ''' </summary>
    Public Sub ShowBotflows(ByVal venmFormMode As FOXEnum.genmFormMode, ByRef objProductKeyInfo As FOXClientLicense.CProductKeyInfo, ByVal hwndOwnerWindow As IntPtr)
        Dim objForm As frmBotflows = Nothing
        Dim objNativeWindow As System.Windows.Forms.NativeWindow = Nothing
        Dim enmAns As System.Windows.Forms.DialogResult
        ' Holds a temporary language engine only when the host set none, so that the form always
        ' has one.
        Dim objLanguageEngine As FOXLanguage.CLanguage = Nothing

        On Error GoTo errHandler

        objForm = New frmBotflows(venmFormMode)
        With objForm
            .Diag = mobjDiag
            .LicenseActivation = mobjLicense
            .ImageList = mobjMainImageList

            If Not mobjLanguage Is Nothing Then
                .LanguagEngine = mobjLanguage
            Else
                ' Created here and owned by this call, and disposed after the dialog closes.
                objLanguageEngine = New FOXLanguage.CLanguage
                .LanguagEngine = objLanguageEngine
            End If 'Not mobjLanguage Is Nothing

            .ProductKeyinfo = objProductKeyInfo
            .Theme = mobjTheme
            ' In any other mode the form gets no Core, even when one was assigned.
            If venmFormMode = FOXEnum.genmFormMode.genmFormMode_Activation Then .Core = mobjCore

            If hwndOwnerWindow <> IntPtr.Zero Then
                objNativeWindow = New System.Windows.Forms.NativeWindow()
                objNativeWindow.AssignHandle(hwndOwnerWindow)

                enmAns = .ShowDialog(objNativeWindow)
            Else
                enmAns = .ShowDialog()
            End If

        End With 'objForm

        On Error Resume Next
        If Not objNativeWindow Is Nothing Then objNativeWindow.ReleaseHandle()
        objNativeWindow = Nothing
        If Not objForm Is Nothing Then objForm.Dispose()
        objForm = Nothing

        ' Only the temporary engine is disposed; the shared mobjLanguage belongs to the host and
        ' stays alive.
        If Not objLanguageEngine Is Nothing Then
            objLanguageEngine.Dispose()
            objLanguageEngine = Nothing
        End If

        Exit Sub

errHandler:
        Dim lngER As Int32 = Err.Number
        Dim strER As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        End If

        Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the editions list taken from mobjEditions, which the License or Editions property last
    ''' set; it can be Nothing if neither was assigned.
    ''' </summary>
    Public Sub ShowEditions(ByVal hwndOwnerWindow As IntPtr)
        Dim objForm As frmEditions = Nothing
        Dim objNativeWindow As System.Windows.Forms.NativeWindow = Nothing
        Dim enmAns As System.Windows.Forms.DialogResult

        On Error GoTo errHandler

        objForm = New frmEditions

        With objForm
            .Diag = mobjDiag
            .License = mobjLicense
            .Editions = mobjEditions
            .MainImageList = mobjMainImageList
            .Theme = mobjTheme
            .LanguageEngine = mobjLanguage

            If hwndOwnerWindow <> IntPtr.Zero Then
                objNativeWindow = New System.Windows.Forms.NativeWindow()
                objNativeWindow.AssignHandle(hwndOwnerWindow)

                enmAns = .ShowDialog(objNativeWindow)
            Else
                enmAns = .ShowDialog()
            End If 'hwndOwnerWindow <> IntPtr.Zero

        End With 'objForm

        On Error Resume Next
        If Not objNativeWindow Is Nothing Then objNativeWindow.ReleaseHandle()
        objNativeWindow = Nothing
        If Not objForm Is Nothing Then objForm.Dispose()
        objForm = Nothing

        Exit Sub

errHandler:
        Dim lngER As Int32 = Err.Number
        Dim strER As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        End If

        Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        Resume Next
    End Sub

    ''' <summary>
    ''' intEditionID and intProductID together identify the edition to look up before anything is
    ''' shown.
    ''' </summary>
    Public Sub ViewEdition(ByVal intEditionID As Int32, ByVal intProductID As Int32, ByVal hwndOwnerWindow As IntPtr)
        Dim objForm As frmEdition = Nothing
        Dim objEdition As FOXClientLicense.CEdition = Nothing
        Dim lngErrNumber As Int32 = 0
        Dim strErrDesc As String = String.Empty
        Dim objNativeWindow As System.Windows.Forms.NativeWindow = Nothing

        On Error GoTo errHandler

        ' A product ID of 0 means the default product: for example, ViewEdition(5, 0, h) looks up
        ' edition 5 under genmLicensableProduct_FOX.
        If intProductID = 0 Then intProductID = FOXEnum.genmLicensableProducts.genmLicensableProduct_FOX
        objEdition = New FOXClientLicense.CEdition

        With objEdition
            .EditionID = intEditionID
            .ProductID = intProductID
        End With

        ' When the lookup returns False, no form is created and a message box shows both IDs and
        ' the error number and text left in lngErrNumber and strErrDesc.
        If mobjLicense.QueryEditionInfo_New(objEdition, lngErrNumber, strErrDesc) = False Then
            Call MsgBox("Failed to retrieve Edition's Information with EditionID(" & intEditionID & ") and ProductID(" & intProductID & ")." & vbCrLf & vbCrLf & "Error " & lngErrNumber & ": '" & strErrDesc & "'", MsgBoxStyle.OkOnly, "View Edition")
        Else
            objForm = New frmEdition

            With objForm
                ' View mode gives the form the looked-up edition to display.
                .FormMode = FOXEnum.genmFormMode.genmFormMode_View
                .MainImageList = mobjMainImageList
                .Theme = mobjTheme
                .LanguageEngine = mobjLanguage
                .Edition = objEdition
                .License = mobjLicense

                If hwndOwnerWindow <> IntPtr.Zero Then
                    objNativeWindow = New System.Windows.Forms.NativeWindow()
                    objNativeWindow.AssignHandle(hwndOwnerWindow)

                    Call .ShowDialog(objNativeWindow)
                Else
                    Call .ShowDialog()
                End If 'hwndOwnerWindow <> IntPtr.Zero

                Dim dlgResults As System.Windows.Forms.DialogResult = .DialogResult

            End With 'objForm
        End If 'mobjLicense.QueryEditionInfo_New(objEdition, lngErrNumber, strErrDesc) = False Then

        On Error Resume Next

        ' The edition was created by this method, so it is disposed here.
        If Not objEdition Is Nothing Then
            objEdition.Dispose()
            objEdition = Nothing
        End If

        If Not objNativeWindow Is Nothing Then objNativeWindow.ReleaseHandle()
        objNativeWindow = Nothing

        ' ShowDialog leaves the form open as an object, so it is closed and disposed explicitly.
        If Not objForm Is Nothing Then
            objForm.Close()
            objForm.Dispose()
            objForm = Nothing
        End If

        Exit Sub

errHandler:
        Dim lngER As Int32 = Err.Number
        Dim strER As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        End If

        Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        Resume Next
    End Sub

    ''' <summary>
    ''' Passing Nothing shows nothing and returns without a message.
    ''' </summary>
    Public Sub ViewProductKeyFeatures(ByVal objProductKeyInfo As FOXClientLicense.CProductKeyInfo, ByVal hwndOwnerWindow As IntPtr)
        Dim objForm As frmEdition = Nothing
        Dim strEdition_ProductKey As String = String.Empty
        Dim objNativeWindow As System.Windows.Forms.NativeWindow = Nothing

        On Error GoTo errHandler

        If Not objProductKeyInfo Is Nothing Then
            objForm = New frmEdition

            With objForm
                ' Edit mode with ProductKeyView set shows the key's edition together with the
                ' features that key overrides, rather than the edition's own defaults.
                .FormMode = FOXEnum.genmFormMode.genmFormMode_Edit
                .MainImageList = mobjMainImageList
                .Theme = mobjTheme
                .LanguageEngine = mobjLanguage
                .Edition = objProductKeyInfo.Edition
                .License = mobjLicense
                .ProductKeyView = True
                .ProductKey = objProductKeyInfo.ProductKey
                ' Feature overrides come from the key, so two keys for the same edition can show
                ' different features.
                .OverriddenFeatures = objProductKeyInfo.OverriddenFeatures

                If hwndOwnerWindow <> IntPtr.Zero Then
                    objNativeWindow = New System.Windows.Forms.NativeWindow()
                    objNativeWindow.AssignHandle(hwndOwnerWindow)

                    Call .ShowDialog(objNativeWindow)
                Else
                    Call .ShowDialog()
                End If 'hwndOwnerWindow <> IntPtr.Zero

                Dim dlgResults As System.Windows.Forms.DialogResult = .DialogResult

            End With 'objForm
        End If 'Not objProductKeyInfo Is Nothing

        ' From here cleanup errors are ignored, so the handle is always released and the form
        ' closed and disposed.
        On Error Resume Next

        If Not objNativeWindow Is Nothing Then objNativeWindow.ReleaseHandle()
        objNativeWindow = Nothing

        ' The form is closed and disposed here after the dialog returns. Only the form is released; the key info
        ' belongs to the caller and is left alone.
        If Not objForm Is Nothing Then
            objForm.Close()
            objForm.Dispose()
            objForm = Nothing
        End If

        Exit Sub

' Same handling as the other dialogs: trace when tracing is on, report, then continue with the
' next statement so the cleanup runs.
errHandler:
        Dim lngER As Int32 = Err.Number
        Dim strER As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        End If

        Call modDiag.MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngER, strER)
        Resume Next
    End Sub

End Class 'Class CFOXLicenseControls
