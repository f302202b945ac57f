' Builds a print version of the active PowerPoint presentation and lets callers add facing pages
' to a presentation. GetPrintVersion runs the steps in a fixed order: facing-page and presentation
' checks, saving the original, then saving a copy under a _PrintVersion name and opening it. On
' that copy, WrapUpdateToc removes facing pages, refreshes the table of contents and pastes the
' facing pages back from a temporary duplicate. FinalizePresentation then saves the copy and marks
' it final. When the target name is an http or https address, the work happens on a file in the
' temp folder, and the result is saved to the address only at the end.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports System.ComponentModel
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace PowerpointToolbox.Print
    Friend NotInheritable Class PrintInterface
        ''' <summary>
        ''' Inserted between the original file name and its extension, and before any numeric index
        ''' added by GetPrintVersionFullName.
        ''' </summary>
        Private Const PrintVersionSuffix As String = "_PrintVersion"

        ''' <summary>
        ''' A False from a check or from the save step returns early and creates nothing. The
        ''' Finally block still closes the wait form and brings the PowerPoint main window to the
        ''' foreground, also when an exception escapes.
        ''' </summary>
        Friend Shared Sub GetPrintVersion(appPpt As Application)
            Dim presentation As Presentation = appPpt.ActivePresentation

            Dim waitForm As WaitForm = WaitForm.GetInstance(True, True)
            Try
                waitForm.SetTitle(Messages.Instance.WaitForm.CheckPrintVersion)
                waitForm.ShowM(1000)
                ' Checks run before the save prompt, so a presentation that fails them is neither
                ' saved nor copied.
                If Not CheckPresentation(presentation) Then Return
                If Not EnsureOriginalPresentationIsSaved(presentation) Then Return
                waitForm.SetTitle(Messages.Instance.WaitForm.CreatePrintVersion)
                CreatePrintVersion(appPpt, presentation)
            Finally
                waitForm.Terminate()
                NativeAPI.TrySetForeGroundWindow(CType(Engine.PowerPoint.Application.HWND, IntPtr))
            End Try
        End Sub

        ''' <summary>
        ''' No prompt appears when ReallySaved reports the presentation as saved. Otherwise the
        ''' result of SaveOriginalPresentation decides whether printing goes on.
        ''' </summary>
        Private Shared Function EnsureOriginalPresentationIsSaved(presentation As Presentation) As Boolean
            If presentation.ReallySaved() Then Return True

            Return SaveOriginalPresentation(presentation)
        End Function

        Private Shared Sub CreatePrintVersion(appPpt As Application, presentation As Presentation)
            Dim printVersionFullName As String = GetPrintVersionFullName(presentation.FullName)
            ' An http or https target is not written directly. The copy is built in the temp
            ' folder under the same file name, and only the finished, final copy is saved to the
            ' address by SaveAs below.
            Dim needTempPresentation As Boolean = PathHelper.IsHttpOrHttps(printVersionFullName)
            Dim workFilePath As String = GetWorkFilePath(printVersionFullName, needTempPresentation)
            Dim printVersion As Presentation = ToolsPpt.SaveCopyAsAndOpen(presentation, workFilePath)
            WrapUpdateToc(appPpt, printVersion)
            FinalizePresentation(appPpt, printVersion)
            If needTempPresentation Then printVersion.SaveAs(printVersionFullName)
            printVersion.Windows(1).Activate()
        End Sub

        Private Shared Function GetWorkFilePath(printVersionFullName As String, needTempPresentation As Boolean) As String
            If needTempPresentation Then Return GetTempFilePath(printVersionFullName)
            Return printVersionFullName
        End Function

        ''' <summary>
        ''' Keeps only the file name and places it in Path.GetTempPath. For example, a target ending
        ''' in Deck_PrintVersion.pptx becomes Deck_PrintVersion.pptx in the temp folder.
        ''' </summary>
        Private Shared Function GetTempFilePath(printVersionFullName As String) As String
            Dim filename As String = printVersionFullName.ToStructuredPath.FileOrFolderName
            Dim tempFolderPath As StructuredPath = Path.GetTempPath.ToStructuredPath
            Dim combinedPath As StructuredPath = tempFolderPath.Combine(filename)
            Dim printVersionTempFilePath As String = combinedPath.PathAsString
            Return printVersionTempFilePath
        End Function

        ''' <summary>
        ''' PrintFinalizer runs first, slide 1 is selected, and the presentation is saved. Only
        ''' after that is it marked final.
        ''' </summary>
        Private Shared Sub FinalizePresentation(appPpt As Application, printVersion As Presentation)
            Dim printFinalizer As PrintFinalizer = New PrintFinalizer(printVersion)
            printFinalizer.FinalizePresentation()
            Dim slides As Slides = printVersion.Slides
            Dim slide As Slide = slides(1)
            slide.Select()
            printVersion.Save()

            ' Alerts are switched off only around the Final assignment, so no PowerPoint dialog
            ' interrupts it. The previous alert level is restored in Finally even if the
            ' assignment throws.
            Dim displayAlerts As PpAlertLevel = appPpt.DisplayAlerts
            Try
                appPpt.DisplayAlerts = PpAlertLevel.ppAlertsNone
                printVersion.Final = True
            Finally
                appPpt.DisplayAlerts = displayAlerts
            End Try
        End Sub

        ''' <summary>
        ''' Facing pages must not shift the table of contents. They are removed from the print
        ''' version before the refresh, then copied back from an unchanged duplicate at their old
        ''' positions, moved by the number of TOC slides the refresh added.
        ''' </summary>
        Private Shared Sub WrapUpdateToc(appPpt As Application, presentation As Presentation)

            Dim facingPages As FacingPages = New FacingPages(presentation)
            Dim slides As Slides = presentation.Slides


            Dim presentations As Presentations = appPpt.Presentations
            Dim tempPresentationFile As FileInfo = SaveCopyInTemp(presentation)
            ' The duplicate still holds every facing page. It is opened editable, untitled and
            ' without a window, and it is closed unsaved at the end.
            Dim tempPresentation As Presentation = presentations.Open(tempPresentationFile.FullName, MsoTriState.msoFalse, MsoTriState.msoTrue, MsoTriState.msoFalse)
            Dim tempSlides As Slides = tempPresentation.Slides
            Dim tempFacingPages As FacingPages = New FacingPages(tempPresentation)

            For Each slide As Slide In slides
                If facingPages.IsFacingPage(slide.SlideIndex) Then
                    slide.Delete()
                End If
            Next

            ' Worked example: a TOC of 2 slides before the refresh and 3 after gives shiftSlides =
            ' 1. A facing page at index 7 after the TOC is then pasted at index 8.
            Dim initialTocLength As Integer = GetTocLength(slides)

            RefreshToc(presentation, tempPresentation, facingPages.PrintSettings.RemoveRedundantSections)

            Dim tocLength As Integer = GetTocLength(slides)

            Dim shiftSlides As Integer = tocLength - initialTocLength
            Dim endOfToc As Boolean = False

            ' Slides are visited in ascending index order, so pasting each facing page at its
            ' index in the duplicate rebuilds the original sequence. Facing pages before the first
            ' TOCSLIDE keep their index unchanged.
            For Each slide As Slide In tempSlides
                If tempFacingPages.IsFacingPage(slide.SlideIndex) Then
                    Dim newSlideIndex As Integer = slide.SlideIndex
                    If endOfToc Then newSlideIndex += shiftSlides
                    'To keep the last enumerated FP
                    slides = presentation.Slides
                    slide.CopyPasteFunctionToSlides(slides, newSlideIndex)
                ElseIf Not endOfToc AndAlso TagKeys.SlideTags.SlideHasTag(slide, "TOCSLIDE") Then
                    endOfToc = True
                End If
            Next
            tempPresentation.CloseWithoutSaving()
        End Sub

        ''' <summary>
        ''' For https files, a random name without extension is used in FileSystem.Temp, and
        ''' SaveCopyAs writes the format that matches .ppt or .pptx. The returned FileInfo adds the
        ''' original extension to that name. Other paths are copied on disk with FileInfo.CopyTo,
        ''' which does not overwrite an existing target.
        ''' </summary>
        Private Shared Function SaveCopyInTemp(presentation As Presentation) As FileInfo
            Dim presentationIsHttps As Boolean = PathHelper.IsHttps(presentation.FullName)
            If presentationIsHttps Then
                Dim randomFilename As String = Path.GetFileNameWithoutExtension(Path.GetRandomFileName)
                Dim tempFileName As String = Path.Combine(FileSystem.Temp, randomFilename)
                Dim extension As String = Path.GetExtension(presentation.FullName)
                Select Case extension.ToLowerInvariant()
                    Case ".ppt"
                        presentation.SaveCopyAs(tempFileName, PpSaveAsFileType.ppSaveAsPresentation)
                    Case ".pptx"
                        presentation.SaveCopyAs(tempFileName, PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
                End Select
                Return New FileInfo(tempFileName & extension)
            End If

            Dim tempFileInfo As FileInfo = FileSystem.CreateTempFileInfo("", False)
            Dim originalFile As New FileInfo(presentation.FullName)
            originalFile.CopyTo(tempFileInfo.FullName)
            Return tempFileInfo
        End Function

        ''' <summary>
        ''' Only the print version's TOC is refreshed. When redundant sections are removed, the
        ''' duplicate gets the same removal, because facing-page indices are read from the duplicate
        ''' and pasted by index into the print version.
        ''' </summary>
        Private Shared Sub RefreshToc(presentation As Presentation, copyPresentation As Presentation, removeRedundantSections As Boolean)
            Dim mainTocController As TocController = TocControllerProvider.GetActiveController(presentation)
            Dim copyTocController As TocController = TocControllerProvider.GetActiveController(copyPresentation)
            mainTocController.RefreshToc(False, True, True, False)
            If removeRedundantSections Then
                mainTocController.RemoveRedundantSections(True)
                copyTocController.RemoveRedundantSections(False)
            End If
        End Sub

        ''' <summary>
        ''' Counts slides tagged TOCSLIDE and returns 0 when there are none. WrapUpdateToc compares
        ''' the counts before and after the refresh.
        ''' </summary>
        Private Shared Function GetTocLength(slides As Slides) As Integer
            Dim tocSlides As Integer = 0
            For Each slide As Slide In slides
                If TagKeys.SlideTags.SlideHasTag(slide, "TOCSLIDE") Then tocSlides += 1
            Next
            Return tocSlides
        End Function

        ''' <summary>
        ''' Facing pages are settled first, since their dialog can cancel everything. The checker's
        ''' errors are then shown together in one message.
        ''' </summary>
        Private Shared Function CheckPresentation(presentation As Presentation) As Boolean
            If Not CheckFacingPagesHaveVisualHelp(presentation) Then Return False

            Dim presChecker As New PresentationChecker(presentation)
            Dim errors As String() = presChecker.Check.ToArray
            If errors.Any Then
                ' Each error appears on its own line after " - ", under the heading text.
                Dim sep As String = Environment.NewLine + " - "
                Dim msg As String = $"{Messages.PowerPoint.Print.Errors}{sep}{String.Join(sep, errors)}"
                UserDialog.ShowMsgBox(msg, vbCritical Or vbExclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Asks about each facing page that lacks visual help, one dialog per index. Slide indices
        ''' are one-based, matching Slides(index).
        ''' </summary>
        Private Shared Function CheckFacingPagesHaveVisualHelp(presentation As Presentation) As Boolean
            Dim facingPages As New FacingPages(presentation)
            Dim slides As Slides = presentation.Slides
            For Each index As Integer In facingPages.GetFacingPagesWithoutVisualHelp
                Dim slide As Slide = slides(index)
                Dim msg As String = String.Format(LorviLin.Common.Language.Messages.PowerPoint.Print.FacingPage.FacingPageWithoutVisualHelp, index)
                ' vbOKCancel (1) Or vbAbortRetryIgnore (2) gives 3, the Yes/No/Cancel button set.
                ' vbCritical (16) Or vbExclamation (48) gives 48, the exclamation icon.
                Dim msgResult = UserDialog.ShowMsgBox(msg, vbOKCancel Or vbAbortRetryIgnore Or vbCritical Or vbExclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
                Select Case msgResult
                    ' Yes deletes the slide's LorviLinPrintFacingPage tag. No adds the visual help
                    ' instead. Cancel stops the whole print creation.
                    Case MsgBoxResult.Yes
                        Dim tags As Tags = slide.Tags
                        tags.Delete("LorviLinPrintFacingPage")
                    Case MsgBoxResult.No
                        facingPages.AddVisualHelp(slide, False)
                    Case MsgBoxResult.Cancel ' Cancel print creation
                        Return False
                    Case Else
                        ' Any other dialog result ends the whole print with an exception instead
                        ' of going on silently.
                        Throw New InvalidEnumArgumentException("msgResult")
                End Select
            Next
            Return True
        End Function

        ''' <summary>
        ''' Returns True when the index can take a facing page. Otherwise it returns the user's
        ''' Yes/No answer to using the next location. The flags 4 Or 16 Or 48 give Yes/No buttons
        ''' with the exclamation icon.
        ''' </summary>
        Friend Shared Function AddFacingPage(presentation As Presentation, index As Integer) As Boolean
            Dim facingPages As New FacingPages(presentation)

            Dim useNextLocationResult As Boolean = False
            Dim canHaveAFacingPage As Boolean = facingPages.CanHaveAFacingPage(index)
            If Not canHaveAFacingPage Then
                Dim msgResult = UserDialog.ShowMsgBox(String.Format(Messages.PowerPoint.Print.FacingPage.InvalidLocation, index), vbYesNo Or vbCritical Or vbExclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
                useNextLocationResult = msgResult = vbYes
            End If

            ' Add is called for a valid index and also after either answer. The third argument
            ' passes whether the next location was accepted.
            facingPages.Add(index, False, useNextLocationResult)
            Return If(canHaveAFacingPage, True, useNextLocationResult)
        End Function

#Region "Print version full name"
        ''' <summary>
        ''' Worked example: C:\Docs\Deck.pptx gives C:\Docs\Deck_PrintVersion.pptx. If that file
        ''' exists, the loop starts at 2, so the next candidates are Deck_PrintVersion2.pptx,
        ''' Deck_PrintVersion3.pptx and so on. The first name that does not exist is returned.
        ''' </summary>
        Private Shared Function GetPrintVersionFullName(originalFileFullName As String) As String
            Dim originalFileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(originalFileFullName)
            Dim extension As String = Path.GetExtension(originalFileFullName)
            Dim directoryName As String = Path.GetDirectoryName(originalFileFullName)
            Dim printVersionFileNameWithoutIndex As String = $"{directoryName}{Path.DirectorySeparatorChar}{originalFileNameWithoutExtension}{PrintVersionSuffix}"
            Dim printVersionFullNameWithoutIndex As String = printVersionFileNameWithoutIndex & extension
            If Not File.Exists(printVersionFullNameWithoutIndex) Then Return printVersionFileNameWithoutIndex & extension

            Dim i As Integer = 1
            Dim fullNameTestExists As String = printVersionFullNameWithoutIndex
            Do While File.Exists(fullNameTestExists)
                i += 1
                fullNameTestExists = printVersionFileNameWithoutIndex & CStr(i) & extension
            Loop

            Return printVersionFileNameWithoutIndex & CStr(i) & extension
        End Function

#End Region
        ''' <summary>
        ''' A presentation with no Path has never been saved, so the Save As prompt decides.
        ''' Otherwise the user must answer Yes before it is saved in place, and any other answer
        ''' stops printing.
        ''' </summary>
        Private Shared Function SaveOriginalPresentation(presentation As Presentation) As Boolean
            If String.IsNullOrEmpty(presentation.Path) Then
                Return ToolsPpt.PromptSaveAsIfNeverSaved(presentation)
            End If

            Dim msgResult As Integer = UserDialog.ShowMsgBox(Messages.PowerPoint.Print.SaveBeforeContinueText, vbYesNo Or vbQuestion Or MsgBoxStyle.MsgBoxSetForeground, Messages.PowerPoint.Print.SaveBeforeContinue)
            If msgResult <> vbYes Then
                Return False
            End If
            presentation.Save()
            Return True
        End Function
    End Class
End Namespace
