' Contract for the Word side of the engine, extending IEngine over the Word interop Application.
' Panes are handled per window: the smart check and autofill members take a
' WordPanePerWindowWrapper typed to the form they concern. Warning computation is split into start
' and end calls, with the controller passed only to the start.
Imports System.Windows.Forms
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings
Imports LorviLin.Engine.WordToolbox.Template
Imports Word = Microsoft.Office.Interop.Word

Public Interface IWordEngine
    Inherits IEngine

    Property Application As MsWord.Application

    ''' <summary>
    ''' The window is Optional and Nothing by default; an IWin32Window can serve as owner for
    ''' WinForms dialogs.
    ''' </summary>
    Function GetOffice2010ManagedWindow(Optional window As MsWord.Window = Nothing) As IWin32Window

#Region " Risk Management "
    Sub AnonymizeDocument()
#End Region

#Region " Develop "
    Sub DisplayChangeColor()

#End Region

#Region " Find "

    Sub TryGoToSourceIfUnique()
    Sub TryLaunchContentUpdater()
    Sub TryLaunchFindTheSourceForm()


#End Region

#Region " Build "

    Sub TryloadTemplateEditionForm(autoDocIntegratorPaneManager As WordPanePerWindowWrapper(Of AutoFillIntegratorForm), autoDocUserPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm))
    Sub TryToUpdateData()
    Sub TryTransformNumberToWords()
    Function OpenAndLoadAutoFillPanel(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm)) As Boolean

#End Region

#Region " Check "

    Function TryToToggleSmartCheckTaskPane(paneManager As WordPanePerWindowWrapper(Of SmartCheckForm)) As Boolean
    Sub TryToComputeWarningsStart(controller As SmartCheckController)
    ''' <summary>
    ''' The first argument is ByRef, so the caller's variable may be replaced; fixParameters is
    ''' typed Object.
    ''' </summary>
    Sub TryToFixWarning(ByRef w As IWarning, fixParameters As Object)
    ''' <summary>
    ''' openDocumentOnContinue is Optional and True by default.
    ''' </summary>
    Function RegenerateAutodocFromTemplate(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillUserForm), optionSet As AutoFillOptionSet, Optional openDocumentOnContinue As Boolean = True) As Boolean
    Sub TryToFixAll(controller As SmartCheckController)
    Sub TryToComputeWarningsEnd()

#End Region

#Region " Communicate "

#Region " Import "

    Sub OpenImportWindow()
    Sub OpenPbiUpdatePane()
#End Region

#End Region

End Interface
