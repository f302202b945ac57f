Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ExcelExport.UpdateAll.ExcelLinkManagerService
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.PowerBiV2
Imports LorviLin.Engine.PowerpointToolbox.Anonymizing
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Word.NumberToWords
Imports LorviLin.Engine.WordToolbox.Integrator
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings
Imports LorviLin.Engine.WordToolbox.Template
Imports LorviLin.Stats.Tracking

''' <summary>
''' The Word engine: each job starts the engine (WordEngineStateManager), checks the document
''' (WordEngineCheckList), runs the feature class that does the job and stops the engine, an
''' error going to HandleException. It becomes Engine.Word and Engine.Instance.
''' </summary>
Public Class WordEngine
    Inherits Engine
    Implements IWordEngine

    Public Property Application As MsWord.Application Implements IWordEngine.Application
    Public Overrides ReadOnly Property FriendlyName As String = "Word"

    Public Overrides ReadOnly Property CommandBars As CommandBars
        Get
            Return Application.CommandBars
        End Get
    End Property

    Public Overrides ReadOnly Property ActiveWindow As Object
        Get
            Return Application.ActiveWindow
        End Get
    End Property

    ''' <summary>The source finder, made at its first use (it shows windows).</summary>
    Private ReadOnly _sourceFinder As New Lazy(Of SourceFinder)(Function() New SourceFinder(NinjectKernel.Get(Of IModalWindowDisplayer)()))

    Public Sub New(application As MsWord.Application, customTaskPanes As CustomTaskPaneCollection)
        MyBase.New(customTaskPanes, New WordEngineStateManager())
        Me.Application = application
        Engine.Word = Me
    End Sub

    ''' <summary>The window that owns LorviLin's forms: the given Word window, else Word's main window.</summary>
    Public Function GetOffice2010ManagedWindow(Optional window As MsWord.Window = Nothing) As IWin32Window Implements IWordEngine.GetOffice2010ManagedWindow
        If window Is Nothing Then Return ManagedWindow.OfCurrentProcessMainWindow
        Return New ManagedWindow(New IntPtr(window.Hwnd))
    End Function

    Protected Overrides Function GetMainWindowHandle() As Integer
        Return GetOffice2010ManagedWindow().Handle.ToInt32()
    End Function

    ''' <summary>
    ''' Runs a job on the active document: the engine started (with an undo record named after the
    ''' job when one is given), the checks passed, then the job; the engine is stopped whatever
    ''' happens.
    ''' </summary>
    Private Sub RunJob(featureName As String, checkList As WordEngineCheckList, job As Action, Optional undoRecordName As String = Nothing)
        Dim withUndoRecord = undoRecordName IsNot Nothing
        If Not WordEngineStateManager.StartEngine(withUndoRecord, If(undoRecordName, "")) Then Return
        Try
            If checkList IsNot Nothing Then WordEngineCheckList.Assert(Application, checkList)
            job()
        Catch ex As Exception
            HandleException(ex, featureName)
        Finally
            WordEngineStateManager.StopEngine(withUndoRecord)
        End Try
    End Sub

    Public Sub AnonymizeDocument() Implements IWordEngine.AnonymizeDocument
        RunJob("AnonymizeDocument", New WordEngineCheckList(True),
               Sub() Call New WordToolbox.Anonymizing.Anonymizer(NinjectKernel.Get(Of IReporter)()).Anonymize(Application.ActiveDocument))
    End Sub

    Public Sub DisplayChangeColor() Implements IWordEngine.DisplayChangeColor
        RunJob("DisplayChangeColor", Nothing, Sub() Call New WordColorReplacer().LaunchReplace())
    End Sub

    Public Sub TryGoToSourceIfUnique() Implements IWordEngine.TryGoToSourceIfUnique
        RunJob("Go To Source", New WordEngineCheckList(True),
               Sub() _sourceFinder.Value.DisplaySourceIfUniqueOrLaunchSourceFinder(Application.Selection))
    End Sub

    Public Sub TryLaunchContentUpdater() Implements IWordEngine.TryLaunchContentUpdater
        RunJob("Content Update Form", New WordEngineCheckList(True),
               Sub() UpdateAllManager.OpenWindow(New WordSelectionWrapper(Application.Selection), New Dictionary(Of LorviLinLink.LorviLinLinkBase, UpdateResultDetail)(), New WordExcelLinkManagerService()))
    End Sub

    Public Sub TryLaunchFindTheSourceForm() Implements IWordEngine.TryLaunchFindTheSourceForm
        RunJob("Find The Source", New WordEngineCheckList(True), Sub() _sourceFinder.Value.LaunchSourceFinder(Application.Selection))
    End Sub

    Public Sub TryloadTemplateEditionForm(autoDocIntegratorPaneManager As WordPanePerWindowWrapper(Of AutoFillIntegratorForm), autoDocUserPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm)) Implements IWordEngine.TryloadTemplateEditionForm
        Dim afterClose As Action = Nothing
        RunJob("Template edition", Nothing, Sub() afterClose = WordTemplatesEditForm.LaunchForm(autoDocIntegratorPaneManager, autoDocUserPaneManager))
        ' The edition asked for runs once the form has closed, outside the engine's run.
        afterClose?.Invoke()
    End Sub

    Public Sub TryToUpdateData() Implements IWordEngine.TryToUpdateData
        RunJob("Update Excel Import", New WordEngineCheckList(True),
               Sub() Call New WordSelectionWrapper(Application.Selection).UpdateSelectionAndDisplayResult(_sourceFinder.Value))
    End Sub

    ''' <summary>The selected number is written in words, in the currency and language the user chose.</summary>
    Public Sub TryTransformNumberToWords() Implements IWordEngine.TryTransformNumberToWords
        Dim checkList As New WordEngineCheckList(True) With {.CheckThatSelectionIsRangeAndNotEmpty = True}
        RunJob("Number To Words", checkList,
               Sub() Call New NumberToWords(UserSettings.Instance.NumberToWordsCurrency, UserSettings.Instance.NumberToWordsLanguage).Apply(Application.Selection.Range),
               "Number to words")
    End Sub

    ''' <summary>Opens the fill-in panel of the active document, made from a template; False when it holds no options.</summary>
    Public Function OpenAndLoadAutoFillPanel(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm)) As Boolean Implements IWordEngine.OpenAndLoadAutoFillPanel
        Dim opened = False
        RunJob("AutoFill", New WordEngineCheckList(True),
               Sub()
                   Dim optionSet As AutoFillOptionSet = Nothing
                   If AutoFillOptionSet.TryLoad(Application.ActiveDocument, optionSet) Then
                       LaunchAutoFillPanel(autoDocPaneManager, optionSet, Application.ActiveDocument)
                       opened = True
                   End If
               End Sub)
        Return opened
    End Function

    ''' <summary>
    ''' Makes the document again from its template, when filling it in failed, and opens the
    ''' fill-in panel on the new document when asked.
    ''' </summary>
    Public Function RegenerateAutodocFromTemplate(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm), optionSet As AutoFillOptionSet, Optional openDocumentOnContinue As Boolean = True) As Boolean Implements IWordEngine.RegenerateAutodocFromTemplate
        Dim regenerated = False
        RunJob("Regenerate AutoDoc", Nothing,
               Sub()
                   Dim document = Application.Documents.Add(optionSet.TemplatePath)
                   Dim newOptionSet As AutoFillOptionSet = Nothing
                   If AutoFillOptionSet.TryLoad(document, newOptionSet) Then
                       If openDocumentOnContinue Then LaunchAutoFillPanel(autoDocPaneManager, newOptionSet, document)
                       regenerated = True
                   End If
               End Sub)
        Return regenerated
    End Function

    ''' <summary>The fill-in panel (a form that holds WPF) opened, its class loaded only then.</summary>
    Private Shared Sub LaunchAutoFillPanel(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm), optionSet As AutoFillOptionSet, document As MsWord.Document)
        AutoFillUserForm.Launch(autoDocPaneManager, optionSet, document)
    End Sub

    ''' <summary>Shows or hides the SmartCheck pane of the active window; True when it is shown.</summary>
    Public Function TryToToggleSmartCheckTaskPane(paneManager As WordPanePerWindowWrapper(Of SmartCheckForm)) As Boolean Implements IWordEngine.TryToToggleSmartCheckTaskPane
        Dim visible = False
        RunJob("SmartCheck", New WordEngineCheckList(True),
               Sub()
                   paneManager.TogglePane(Application.ActiveWindow, Nothing)
                   visible = paneManager.IsPaneVisible(Application.ActiveWindow)
               End Sub)
        Return visible
    End Function

    ''' <summary>
    ''' Starts the engine for a SmartCheck analysis; the analysis stops it once the document is
    ''' restored (TryToComputeWarningsEnd), or here when it fails before that.
    ''' </summary>
    Public Sub TryToComputeWarningsStart(controller As SmartCheckController) Implements IWordEngine.TryToComputeWarningsStart
        If Not WordEngineStateManager.StartEngine(False) Then Return
        Try
            WordEngineCheckList.Assert(Application, New WordEngineCheckList(True))
            controller.ComputeWarnings()
        Catch ex As Exception
            HandleException(ex, "SmartCheck")
        Finally
            If IsRunning Then WordEngineStateManager.StopEngine(False)
        End Try
    End Sub

    Public Sub TryToComputeWarningsEnd() Implements IWordEngine.TryToComputeWarningsEnd
        WordEngineStateManager.StopEngine(False)
    End Sub

    Public Sub TryToFixWarning(ByRef w As IWarning, fixParameters As Object) Implements IWordEngine.TryToFixWarning
        Dim warning = w
        RunJob("SmartCheck fix", Nothing, Sub() warning.Fix(fixParameters), "SmartCheck fix")
    End Sub

    Public Sub TryToFixAll(controller As SmartCheckController) Implements IWordEngine.TryToFixAll
        RunJob("SmartCheck fix all", Nothing, Sub() controller.FixAll(), "SmartCheck fix all")
    End Sub

    Public Sub OpenImportWindow() Implements IWordEngine.OpenImportWindow
        If Not FeatureManager.GetInstance().IsFeatureActive(Features.PowerBiLink) Then Return
        RunJob("Power BI import", New WordEngineCheckList(True), Sub() PowerBiRibbonManager.GetInstance().OpenImportWindow())
    End Sub

    Public Sub OpenPbiUpdatePane() Implements IWordEngine.OpenPbiUpdatePane
        If Not FeatureManager.GetInstance().IsFeatureActive(Features.PowerBiLink) Then Return
        RunJob("Power BI update", New WordEngineCheckList(True), Sub() PowerBiRibbonManager.GetInstance().OpenUpdatePane())
    End Sub

    Public Overrides Function DisplayLibraryV2(settingsViewModelFactory As PowerPoint.Templates.UI.SettingsViewModelFactory) As TaskPaneWrapper.CustomTaskPaneCollectionWrapper
        Dim pane As TaskPaneWrapper.CustomTaskPaneCollectionWrapper = Nothing
        RunJob("Shape Library", New WordEngineCheckList(True),
               Sub() pane = LibraryV2PaneHostForm.ShowPane(New WordApplication(Application), TaskPanes, settingsViewModelFactory, LorviLinActions.LibShowWordLibrary))
        Return pane
    End Function
End Class
