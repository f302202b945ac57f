' Contract for the PowerPoint side of the engine, extending IEngine over the PowerPoint interop
' Application. It covers presentation, slide, shape, table-of-contents and pane commands, and
' raises an exit-required event. Collaborators such as style repositories, view models and AI
' authentication arrive as arguments, so the caller picks the instance each command uses. The
' Function members that open panes return a CustomTaskPaneCollectionWrapper. Some of them take the
' Office Tools CustomTaskPaneCollection to work in. The tombstone database calls return an
' OperationResult rather than a Boolean.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Authentication
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.UI
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.CustomShapes
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Creators
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.PowerPoint.SlideCheck
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.ViewModels
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.Tombstone
Imports LorviLin.Engine.Tools.TaskPaneWrapper

Public Interface IPowerpointEngine
    Inherits IEngine

    ''' <summary>
    ''' Parameterless event: handlers receive no sender or arguments, only the signal.
    ''' </summary>
    Event LorviLinExitRequired()

#Region " Powerpoint application handler "
    Property Application As Application
#End Region

#Region " Presentation "

#Region " Create "

    Sub AddPresentationFromDefaultTemplate()

#End Region

#Region " Freeze "

    Sub TryToFreeze()

#End Region

#Region " Develop "

    Sub AnonymizePresentation()
    Sub CopyThemeAcrossPresentations()
    Sub CopyTocOptions()
    ''' <summary>
    ''' Table and shape style sources come from the caller, so a sample can be built from any
    ''' implementation.
    ''' </summary>
    Sub CreateSampleDocument(tableStyleService As ITableStyleService, shapeStyleRepository As IShapeStyleRepository)
    Sub DeleteShapeStylesStorageShapes()
    Sub DisplayChangeColor()
    ''' <summary>
    ''' Both the presentation to examine and the IUserNotifyingCheck come from the caller.
    ''' </summary>
    Sub DisplayNotificationIfOutdatedSlidesFound(presentation As Presentation, userNotifyingCheck As IUserNotifyingCheck)
    Sub GenerateStandardLayouts()
    Sub TryShowSlideConverterPane(slideConverterPaneViewModel As SlideConverterPaneViewModel)
    Sub ZalderenConvertSlide()
    Sub PasteTocOptions()
    Sub SlideCheck()
    Sub TryAddFacingPage()
    ''' <summary>
    ''' Adding, custom-adding and the delete window all take an IShapeStyleRepository from the
    ''' caller.
    ''' </summary>
    Sub TryAddShapeStyle(shapeStyleRepository As IShapeStyleRepository)
    Sub TryAddCustomShapeStyle(shapeStyleRepository As IShapeStyleRepository)
    Sub TryDisplayTableStylesManagerWindow(tableStylesManagerWindowViewModel As TableStylesManagerWindowViewModel)
    Sub TryDisplayCustomShapesManagerWindow(customShapesManagerWindowViewModel As CustomShapesManagerWindowViewModel)
    Sub TryDisplayDeleteShapeStyleWindow(shapeStyleRepository As IShapeStyleRepository)

#End Region

#Region " Build "

    Sub TryApplyMasterFormat()
    Sub TryChangeSlideLayout()
    Sub TryCreatePresentationFromTemplate(template As LorviLin.Engine.PowerpointToolbox.Templates.Template)

#End Region

#Region " Store "

    Sub TryOpenTocSettings()
    Sub TryEditTombstoneDatabaseSettings()

#End Region

#End Region

#Region " Slide "


#Region " Insert "

    Sub TryGetPrintVersion()
    Sub TryGoToSourceIfUnique()
    ''' <summary>
    ''' The same optional -1 insertLocation as TryInsertSubSectionSlide, whose comment gives its
    ''' meaning; pass a real index such as 3 when the slide is known.
    ''' </summary>
    Sub TryInsertSection(Optional insertLocation As Integer = -1, Optional needToStartEngine As Boolean = True)
    ''' <summary>
    ''' Unlike TryInsertSection, this also receives the outline button state and an Action to toggle
    ''' it.
    ''' </summary>
    Sub TryInsertSubSectionSlide(outlinePressed As Boolean, toggleOutline As Action, Optional insertLocation As Integer = -1, Optional needToStartEngine As Boolean = True) 'insertLocation = -1 indicates the slideindex is not known > create
    Sub TryInsertGlobalTocSlide()
    Sub TryLaunchContentUpdater()
    Sub TryOpenExcelLinkInformationWindow()

#End Region

#Region " Communicate "

#Region " Send "

    Sub OpenSendWindow()

#End Region

#End Region

#Region " Organize "

    Sub TrySpreadHeight()
    Sub TrySpreadWidth()

#End Region

#Region " Build "

    ''' <summary>
    ''' Opening returns the pane wrapper, while applying takes a PowerPoint Selection to paint.
    ''' </summary>
    Function TryLaunchSmartPainter() As CustomTaskPaneCollectionWrapper
    Sub TryApplySmartPainter(sel As Selection)
    Sub TryToSortTable()
    Sub TryToUnFreezeSelectedSlide()
    Sub TryToUpdateData()

#End Region

#Region " Store "
    Sub TryRefreshToc()
#End Region

#End Region

#Region " Shape "

#Region " Build "

    ''' <summary>
    ''' Boolean result; startUndoEntry and isPreview are required on every call, with no defaults.
    ''' </summary>
    Function TryApplyShapeStyle(shapeStyle As IShapeStyle, startUndoEntry As Boolean, isPreview As Boolean) As Boolean
    ''' <summary>
    ''' The table counterpart keeps startUndoEntry but has no preview flag.
    ''' </summary>
    Function TryApplyTableStyle(tableStyle As TableStyle, startUndoEntry As Boolean) As Boolean

#End Region

#End Region

#Region " ApplicationEvents "

    ''' <summary>
    ''' Fully qualified MsoLanguageID, although Microsoft.Office.Core is imported; both forms name
    ''' the same enum.
    ''' </summary>
    Function TryChangeLanguage(lang As Microsoft.Office.Core.MsoLanguageID) As Boolean

#End Region

#Region " Panes "

#Region " Build "

    ''' <summary>
    ''' The pane collection type is spelled out in full here, though its namespace is imported
    ''' above.
    ''' </summary>
    Function TryDisplayTombstonePane(panes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
    ''' <summary>
    ''' Tombstone database calls report an OperationResult; the update form takes a
    ''' PreviewTombstone.
    ''' </summary>
    Function TryInsertTombstoneIntoDatabase() As OperationResult
    Function TryOpenOutline(panes As CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
    Function TryUpdateTombstone(tombstone As PreviewTombstone) As OperationResult

#End Region

#Region " Organize "

    Function TryToShowArrangePane(customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper

#End Region

#End Region

#Region " Stores "

#Region " Building "

    Sub UndoApplyShapeStyle()

#End Region

#Region " Shared "
    Sub SaveOriginalShapeStylesBeforePreview()

#End Region

#End Region

#Region " Tables of Contents "

#Region " World "

    Sub TryResumeTocEdition()
    ''' <summary>
    ''' Both TOC items come from the caller; needToStartEngine defaults to True, as in the insert
    ''' commands.
    ''' </summary>
    Sub TryInsertSubSectionWithoutDivider(presentationTocItem As IPresentationAsTocItem, slideItem As SlideAsTocItem, Optional needToStartEngine As Boolean = True)

#End Region

#End Region

#Region " FactSet Lookup "

#Region " Check "

    Sub TryConvertFactSetLinks()

#End Region

#Region " Fix "

    Sub TryDeleteFactSetConversionResults()

#End Region

#End Region

#Region " Cross Referencing "

    Function ShowCrossReferencing() As CustomTaskPaneCollectionWrapper
    Function ShowNewOutlinePane() As CustomTaskPaneCollectionWrapper

#End Region

#Region " Finalize "

#Region " Communicate "

    ''' <summary>
    ''' opens the finalize window
    ''' </summary>
    Sub OpenFinalizeWindow()

#End Region

#End Region

#Region " New Gif "

    Sub TryInsertGifEverywhere()

#End Region

#Region " Insert Guides "

    Sub DisplayInsertGuidesWindow()

#End Region

#Region " Insert Image From File "

    Sub InsertImagesFromFiles()

#End Region

#Region " Tags "

    Sub ShowTags()
    Sub InsertSerializedShape()
    Sub SerializeSelectedShape()

#End Region

#Region " Toggle Font "

    Sub ToggleFont()

#End Region

#Region " Add Custom Colors "

    Sub AddCustomColors()

#End Region

#Region " Shape Send "

    Sub TrySendShapesToSlideMask()
    Sub TryRestoreShapesIntoSlide()

#End Region

#Region " Import "
    ''' <summary>
    ''' Takes isRibbonActivated, unlike the parameterless Word engine versions of these same two
    ''' commands.
    ''' </summary>
    Sub OpenImportWindow(isRibbonActivated As Boolean)
    Sub OpenPbiUpdatePane(isRibbonActivated As Boolean)
#End Region

#Region " Template Manager "
    ''' <summary>
    ''' The view model is built by the caller and passed in, as for the other manager windows.
    ''' </summary>
    Sub TryOpenTemplateManager(templateManagerViewModel As LorviLin.Engine.PowerpointToolbox.Templates.UI.TemplateManagerViewModel)

    ''' <summary>
    ''' Add LorviLin paragraph style to selection
    ''' </summary>
    ''' <param name="style">style set to shape</param>
    Sub ApplyParagraphStyle(style As PowerPoint.Paragraph.ParagraphStyles.ParagraphStyle)
#End Region

#Region " Options "
    ''' <summary>
    ''' Optional tab name; it is Nothing when omitted.
    ''' </summary>
    Sub OpenPresentationOptionsPane(Optional tabToSelect As String = Nothing)
#End Region

#Region " Import Excel Styles "
    ''' <summary>
    ''' The ExcelTableStyleImporter is supplied by the caller rather than created by the engine
    ''' contract.
    ''' </summary>
    Sub ImportExcelStyles(excelTableStyleImporter As ExcelTableStyleImporter)
#End Region

#Region " Open AI "

    Sub Translate()

#End Region

#Region " Ui "
    ''' <summary>
    ''' AI pane view model and AI authentication both arrive per call as arguments.
    ''' </summary>
    Sub ShowAiPane(aiPaneViewModel As PowerPoint.AzureOpenAI.UI.AiPaneViewModel)
#End Region

#Region " Summarize "

    Sub SummarizeAiSlide(azureAIAuthentication As IAzureAIAuthentication)

#End Region

#Region " Unlock "

    Sub UnlockSlide()

#End Region

End Interface
