' Excel content held by an export source (chart, range or cell text) is pasted into PowerPoint or
' Word, sized and placed there, and link information is written onto the result so that it can be
' refreshed later. Subclasses supply the sheet-specific parts through abstract members, such as
' copying to the clipboard, protection checks, export recording, resizing and disposal. This base
' class holds the workbook and ExportID that every path shares. The paste methods read whatever
' the clipboard holds, so CopiedAsBitmap must match what was copied because it picks the paste
' format. Shared factories choose the concrete source, and GetAvailability decides whether an
' update can run, possibly after asking to unhide the sheet.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.PowerPoint
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.ExcelExport.HideTextExports
Imports LorviLin.Engine.ExcelExport.HideTextExports.Manager
Imports LorviLin.Engine.ExcelExport.Source
Imports LorviLin.Engine.ExcelExport.StorageInPptHelper
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.HideTextExports
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Shared.Link.WordPower
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Common.Extensions.DateTimeExtensions
Imports Word = Microsoft.Office.Interop.Word

Namespace ImportExcel.Source

    <Serializable()>
    <ComVisible(True)>
    <SerializedIn("Marshalling between Office apps", Method.COMMarshaling)>
    Partial Public MustInherit Class ImportSource
        Implements IImportSource

        ''' <summary>
        ''' Identity of this export, returned by SourceInfo and replaceable through SetSourceInfo;
        ''' LastExportTime is read from its stored date string.
        ''' </summary>
        Protected _exportId As ExportID
        ''' <summary>
        ''' Workbook reference that Dispose releases and clears, after which Wb returns Nothing and
        ''' Application can no longer be reached.
        ''' </summary>
        Private _wb As Workbook
        Private _name As String

        Public MustOverride ReadOnly Property SourceType As ExportTypes Implements IImportSource.SourceType

        Public MustOverride ReadOnly Property Width As Double Implements IImportSource.Width

        Public MustOverride ReadOnly Property SheetName As String Implements IImportSource.SheetName
        Public MustOverride ReadOnly Property SheetId As String Implements IImportSource.SheetId

        Public MustOverride Property SheetVisibility As XlSheetVisibility Implements IImportSource.SheetVisibility

        Public MustOverride ReadOnly Property IsRangeTotallyHidden As Boolean Implements IImportSource.IsRangeTotallyHidden

        Public MustOverride ReadOnly Property DeletedByUser As Boolean Implements IImportSource.DeletedByUser

        Public MustOverride ReadOnly Property SourceDetails As String Implements IImportSource.SourceDetails


        Public MustOverride Sub Activate() Implements IImportSource.Activate
        Public MustOverride Function ProtectionAllowsUpdate() As Boolean Implements IImportSource.ProtectionAllowsUpdate
        Public MustOverride Function ProtectionAllowsExport() As Boolean Implements IImportSource.ProtectionAllowsExport
        Public MustOverride Sub CopyData(pictureAppearance As XlPictureAppearance) Implements IImportSource.CopyData
        Public MustOverride Sub RecordExport(Optional newUid2 As String = "") Implements IImportSource.RecordExport
        Public MustOverride Sub UnrecordExport() Implements IImportSource.UnrecordExport

        Public MustOverride Sub AskToMakeRangeVisibleIfNeeded() Implements IImportSource.AskToMakeRangeVisibleIfNeeded

        Public MustOverride Sub EnableDrawingObjectsDisplayIfNeeded() Implements IImportSource.EnableDrawingObjectsDisplayIfNeeded

        Protected MustOverride Sub SpecificDispose()
        Protected MustOverride Function SpecificResizeBeforeExport(newWidth As Single, newHeight As Single) As Boolean


        ''' <summary>
        ''' Export Values ID
        ''' </summary>
        Public ReadOnly Property SourceInfo As ExportID Implements IImportSource.SourceInfo
            Get
                Return _exportId
            End Get
        End Property

        Public ReadOnly Property LastExportTime As DateTime Implements IImportSource.LastExportTime
            Get
                ' Parses the stored last-export string through ExportID, so the result depends on
                ' that string's format.
                Return ExportID.GetTimeFromString(Me.SourceInfo.StrLastExportDate)
            End Get
        End Property

        Public ReadOnly Property LastExportLocalTime As String Implements IImportSource.LastExportLocalTime
            Get
                ' Same instant as LastExportTime, turned into a local-time string for display.
                Return DateTimeExtensions.ToLocalDisplayableTime(LastExportTime)
            End Get
        End Property


        ''' <summary>
        ''' Workbook containing the source
        ''' </summary>
        Public ReadOnly Property Wb As Workbook Implements IImportSource.Wb
            Get
                Return _wb
            End Get
        End Property

        Public Property Name As String Implements IImportSource.Name
            Get
                Return _name
            End Get
            Protected Set(value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' Excel Application
        ''' </summary>
        Public ReadOnly Property Application As Microsoft.Office.Interop.Excel.Application Implements IImportSource.Application
            Get
                ' Reached through the workbook, so it works only while the workbook reference has
                ' not been disposed.
                Return Me.Wb.Application
            End Get
        End Property

        Public ReadOnly Property IsInHiddenWorksheet As Boolean Implements IImportSource.IsInHiddenWorksheet
            Get
                ' Any state other than fully visible, including very hidden, counts as hidden.
                Return SheetVisibility <> XlSheetVisibility.xlSheetVisible
            End Get
        End Property

        Public Overridable ReadOnly Property InitialRangeState As InitialRangeState Implements IImportSource.InitialRangeState
            Get
                ' The base class reports no initial range state; sources that remember how a range
                ' looked before export override this.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="workBook">Workbook containing the source</param>
        ''' <param name="id">ID</param>
        Protected Sub New(workBook As Workbook, id As ExportID)
            ' Stores both references as given; subclasses add their own Excel object on top of
            ' these.
            _wb = workBook
            _exportId = id
        End Sub

        Public Sub SetSourceInfo(exportID As ExportID) Implements IImportSource.SetSourceInfo
            ' Swaps the whole identity, so later link information and LastExportTime reflect the
            ' new ID.
            _exportId = exportID
        End Sub

        ''' <summary>
        ''' Chooses the paste data type in both PowerPoint and Word (bitmap when set, enhanced
        ''' metafile otherwise); in Word it also makes the paste temporarily force inline wrapping.
        ''' </summary>
        Public Property CopiedAsBitmap As Boolean Implements IImportSource.CopiedAsBitmap

#Region "Paste in PPT"

        '  Title: PasteInPPTAndResize
        '
        ' Purpose: Paste Excel picture in PPT and resize it
        '  Inputs: PPTObject, pastedObject name containing the object, DestShapeSnapshot
        ' Outputs: Updated PPT containing the new Excel picture
        '
        Public Sub PasteInPptAndResizeFromExcelNoDestShape(ByRef slide As Slide,
                                                           desiredWidth As Single,
                                                           pictureAppearance As XlPictureAppearance) Implements IImportSource.PasteInPptAndResizeFromExcelNoDestShape

            ' The caller gets no shape back here, so the pasted shape's COM reference is released
            ' at once.
            Dim sh As Microsoft.Office.Interop.PowerPoint.Shape = Me.PasteInPptAndResize(slide, desiredWidth, Nothing, pictureAppearance)

            EnsureObjectRelease(sh)
        End Sub

        '  Title: PasteInPPTAndResize
        '
        ' Purpose: Paste Excel picture in PPT and resize it
        '  Inputs: PPTObject, pastedObject name containing the object, DestShapeSnapshot
        ' Outputs: Updated PPT containing the new Excel picture
        '
        Public Sub PasteInPptAndResizeFromExcel(slide As Slide,
                                                desiredWidth As Single,
                                                destShapeSnapshot As ExcelLinkContextualMenu.IShapeSnapshot,
                                                pictureAppearance As XlPictureAppearance) Implements IImportSource.PasteInPptAndResizeFromExcel

            Dim sh As Microsoft.Office.Interop.PowerPoint.Shape = Me.PasteInPptAndResize(slide, desiredWidth, destShapeSnapshot, pictureAppearance)
            EnsureObjectRelease(sh)
        End Sub

        Private Shared Sub EnsureObjectRelease(shape As Microsoft.Office.Interop.PowerPoint.Shape)
            ' Releases the shape's COM wrapper and then collects twice around the finalizer queue,
            ' so wrappers created during the paste are finalized before control returns; clearing
            ' the parameter only clears the local copy.
            Marshal.ReleaseComObject(shape)
            shape = Nothing

            ' Force garbage collection
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Sub


        Public Function PasteInPptAndResize(slide As Slide,
                                            desiredWidth As Single,
                                            destShapeSnapshot As ExcelLinkContextualMenu.IShapeSnapshot,
                                            pictureAppearance As XlPictureAppearance) As Microsoft.Office.Interop.PowerPoint.Shape Implements IImportSource.PasteInPptAndResize

            Dim pptApp = slide.Application

            ' Opens a separate undo entry, so the paste, link recording and resize are kept apart
            ' from earlier user edits.
            pptApp.StartNewUndoEntry()

            Dim newPic As Microsoft.Office.Interop.PowerPoint.ShapeRange = Nothing
            ' Errors while reading the window or selection are ignored, for example when there is
            ' no usable active window, and the paste still goes ahead.
            Try
                Dim dw As DocumentWindow = pptApp.ActiveWindow
                Dim selection As Selection = dw.Selection
                Dim selectionType As PpSelectionType = selection.Type

                If selectionType = PpSelectionType.ppSelectionShapes OrElse selectionType = PpSelectionType.ppSelectionText Then
                    'Cela évite de coller les objets dans la shape sélectionnée.
                    selection.Unselect()
                End If
            Catch
            End Try

            Log.Info("calling PasteSpecial", , "PasteInPptAndResize")
            Dim pptShapes = slide.Shapes
            ' Must match the clipboard format produced when the source was copied; otherwise
            ' PasteSpecial has nothing suitable to paste.
            Dim pasteType = If(Me.CopiedAsBitmap, PpPasteDataType.ppPasteBitmap, PpPasteDataType.ppPasteEnhancedMetafile)
            ' The clipboard can be briefly busy, so the paste runs through the retry wrapper
            ' instead of being called once.
            ClipboardWrapper.ObsoleteRetryAction(
                Sub()
                    newPic = pptShapes.PasteSpecial(pasteType)
                End Sub)
            ' PasteSpecial can return several shapes; the last one in the range is treated as the
            ' pasted picture.
            Dim newShape As Microsoft.Office.Interop.PowerPoint.Shape = newPic(newPic.Count)

            Marshal.ReleaseComObject(newPic)

            Log.Info("recording export in ppt", , "PasteInPptAndResize")
            Dim lorviLinLink As New LinkStoredInformation(Me, pictureAppearance)
            ' Link information is written before sizing, so it is stored even when the early
            ' return for zero width is taken below.
            lorviLinLink.RecordImportSource(newShape)

            Log.Info("set shape dimensions", , "PasteInPptAndResize")
            ' A zero-width shape is returned unsized and unpositioned; this also avoids dividing
            ' by zero in the height ratio.
            If newShape.Width = 0 Then Return newShape
            ' Height keeps the pasted aspect ratio: a 200 x 100 picture with desired width 500
            ' gives height 250.
            Dim desiredHeight = newShape.Height * desiredWidth / newShape.Width
            Dim pres = pptApp.ActivePresentation
            Dim pageSetup = pres.PageSetup
            With newShape
                ' Fits the width to the slide and scales the height with it: on a 720-wide slide,
                ' 900 x 450 becomes 720 x 360.
                If desiredWidth > pageSetup.SlideWidth Then
                    desiredHeight = desiredHeight * pageSetup.SlideWidth / desiredWidth
                    desiredWidth = pageSetup.SlideWidth
                End If
                ' If the picture is still too tall, only the width is reduced; with slide height
                ' 540, 800 x 600 gives width 720. The height follows once the aspect ratio is
                ' locked below.
                If desiredHeight > pageSetup.SlideHeight Then
                    desiredWidth = desiredWidth * pageSetup.SlideHeight / desiredHeight
                End If
            End With

            ' The aspect ratio is locked before the width is set, so PowerPoint adjusts the height
            ' in proportion.
            newShape.LockAspectRatio = MsoTriStateExtensions.ToMsoTriState(True)
            newShape.Width = desiredWidth

            Log.Info("set shape location", , "PasteInPptAndResize")
            ' When replacing an existing shape, its top-left corner is reused. Otherwise the
            ' picture is centred on the slide master: a master 720 wide and a shape 400 wide give
            ' Left 160.
            If Not destShapeSnapshot Is Nothing Then
                newShape.Left = destShapeSnapshot.Left
                newShape.Top = destShapeSnapshot.Top
            Else
                With pres.SlideMaster
                    newShape.Left = .Width / 2 - newShape.Width / 2
                    newShape.Top = .Height / 2 - newShape.Height / 2
                End With
            End If

            Return newShape
        End Function

        Public Function PasteTextInPpt(destShape As Microsoft.Office.Interop.PowerPoint.Shape,
                                       text As String,
                                       pictureAppearance As XlPictureAppearance) As Microsoft.Office.Interop.PowerPoint.Shape Implements IImportSource.PasteTextInPpt
            ' Replaces all text in the destination shape's text frame, then records link
            ' information on that same shape, which is also what the function returns.
            Dim pptApp As Microsoft.Office.Interop.PowerPoint.Application = CType(destShape.Application, Microsoft.Office.Interop.PowerPoint.Application)
            pptApp.StartNewUndoEntry()

            Dim destTextRange As TextRange
            Dim destTextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame = destShape.TextFrame
            destTextRange = destTextFrame.TextRange
            destTextRange.Text = text

            Dim lorviLinLink As New LinkStoredInformation(Me, pictureAppearance)
            lorviLinLink.RecordImportSource(destShape)

            Return destShape
        End Function

        Public Function InsertHyperlinkInPpt(destTextRange As TextRange,
                                             destActiveSlide As Slide,
                                             text As String,
                                             pictureAppearance As XlPictureAppearance) As Microsoft.Office.Interop.PowerPoint.Hyperlink Implements IImportSource.InsertHyperlinkInPpt
            destActiveSlide.Application.StartNewUndoEntry()

            ' The serialized link information is used both to build the hyperlink ID and as the
            ' link data on the new hyperlink, so the two stay the same.
            Dim linkInfo As String = LinkInformationStringConverter.ImportInfoToString(New LinkStoredInformation(Me, pictureAppearance))
            Dim hyperlinkId As PptHyperlinkWrapper.HyperlinkID
            Dim destPresentation As Presentation = CType(destActiveSlide.Parent, Presentation)
            Dim presWrapper As New PresentationWrapper(destPresentation)
            hyperlinkId = New PptHyperlinkWrapper.HyperlinkID(linkInfo, presWrapper, destTextRange)

            ' Creation can fail and return Nothing; in that case nothing is unhidden and the
            ' function returns Nothing through the null-conditional access.
            Dim newLink As ExportedPowerPointHyperlink = ExportedPowerPointHyperlink.TryCreateLorviLinHyperlink(destTextRange, text, linkInfo, hyperlinkId)

            ' When the presentation keeps links hidden, links are made visible again through the
            ' Ninject-resolved manager so the new link can be seen, and the edit cursor is placed
            ' after it.
            If newLink IsNot Nothing AndAlso presWrapper.LinksVisibility() = TextExportsVisibility.Hidden Then
                Dim hideManager As IHideTextExportsManager = NinjectHelpers.NinjectKernel.Get(Of IHideTextExportsManager)()
                hideManager.Unhide(presWrapper, True)
                PutEditCursorNextToNewLink(newLink)
            End If

            Return newLink?.Hyperlink
        End Function

        Private Shared Sub PutEditCursorNextToNewLink(wrapper As ExportedPowerPointHyperlink)
            ' Walks from the hyperlink up to its ActionSetting and then to the owning TextRange;
            ' if that parent is not a text range, the cursor is left where it is.
            Dim linkAction As ActionSetting = CType(wrapper.Hyperlink.Parent, ActionSetting)
            Dim linkTextRange As TextRange = TryCast(linkAction.Parent, TextRange)
            If linkTextRange Is Nothing Then Return
            ' A zero-length range just past the last character, when selected, puts the caret
            ' right after the link text.
            linkTextRange.Characters(linkTextRange.Count + 1, 0).Select()
        End Sub

        Public Sub ReplaceHyperlinkText(linkWrapper As ExportedPowerPointHyperlink, text As String, pictureAppearance As XlPictureAppearance) Implements IImportSource.ReplaceHyperlinkText
            ' Rewrites both the visible text and the stored link information, so an updated link
            ' carries this source's current state.
            linkWrapper.WriteText(text, LinkInformationStringConverter.ImportInfoToString(New LinkStoredInformation(Me, pictureAppearance)))
        End Sub


#End Region

#Region "Paste in Word"
        Public Sub PasteInWordAndResizeFromExcelNoDestShape(ByRef wordSelection As MsWord.Selection,
                                                            desiredWidth As Single, pictureAppearance As XlPictureAppearance) Implements IImportSource.PasteInWordAndResizeFromExcelNoDestShape
            ' Word counterpart of the PowerPoint method: the pasted wrapper is not returned, so
            ' its COM object is released straight away.
            Dim PastedObj As IExportedWordShape = PasteInWordAndResize(wordSelection, desiredWidth, pictureAppearance, Nothing)
            EnsureObjectRelease(PastedObj)
        End Sub

        Public Sub PasteInWordAndResizeFromExcel(ByRef wordSelection As MsWord.Selection, desiredWidth As Single, ByRef destShape As Object, pictureAppearance As XlPictureAppearance) Implements IImportSource.PasteInWordAndResizeFromExcel
            Dim PastedObj As IExportedWordShape = PasteInWordAndResize(wordSelection, desiredWidth, pictureAppearance, destShape)
            EnsureObjectRelease(PastedObj)
        End Sub

        Private Shared Sub EnsureObjectRelease(sh As IExportedWordShape)
            ' Word shapes are wrapped, so release goes through the wrapper rather than Marshal
            ' directly; the double collection then finalizes leftover wrappers.
            sh.ReleaseUnderlyingComObject()
            sh = Nothing

            ' Force garbage collection
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Sub


        Public Function PasteInWordAndResize(ByRef wordSelection As MsWord.Selection,
                                             desiredWidth As Single, pictureAppearance As XlPictureAppearance, ByRef destShape As Object) As IExportedWordShape Implements IImportSource.PasteInWordAndResize
            ' Three placement modes: no destination shape (paste at the selection), an inline
            ' destination, or a floating destination whose position settings are copied to the new
            ' shape. Each mode then sets the width and records link information.
            Dim wordApp As MsWord.Application = wordSelection.Application
            Dim pastedObj As IExportedWordShape = Nothing

            ' Groups the edits into one custom undo record; it is closed near the end of the
            ' normal path, after link information is recorded.
            ToolsWord.TryToStartCustomRecord(wordApp, Messages.Instance.Word.UndoRecord.Export)

            ' A Nothing destination selects the insert-at-selection branch; otherwise the
            ' wrapper's runtime type picks the inline or floating branch.
            Dim sourceDestShape As IExportedWordShape = CType(destShape, IExportedWordShape)

            Dim pastedWordRange As MsWord.Range = wordSelection.Range
            Dim pasteType As MsWord.WdPasteDataType = If(Me.CopiedAsBitmap, MsWord.WdPasteDataType.wdPasteBitmap, MsWord.WdPasteDataType.wdPasteEnhancedMetafile)
            ' Used to detect whether a paragraph mark already follows the insertion point.
            Const CARRIAGE_RETURN As String = vbCr

            Dim prevPictureWrapType As Nullable(Of MsWord.WdWrapTypeMerged)

            Try
                ' In Word's enumeration the value 0 is inline wrapping; for bitmaps pasted under
                ' any other default, the setting is saved and forced to inline, and the Finally
                ' block puts it back.
                If Me.CopiedAsBitmap AndAlso wordApp.Options.PictureWrapType <> 0 Then
                    prevPictureWrapType = wordApp.Options.PictureWrapType
                    wordApp.Options.PictureWrapType = MsWord.WdWrapTypeMerged.wdWrapMergeInline
                End If

                If sourceDestShape Is Nothing Then
                    Log.Info("proceed with no dest shape", , "PasteInWordAndResize")
                    Dim cursorIsInTable = False
                    If CBool(wordSelection.Information(MsWord.WdInformation.wdWithInTable)) Then
                        Log.Info("Table detected", , "PasteInWordAndResize")
                        cursorIsInTable = True
                        ' Inside a table the picture goes into the first cell of the selection, at
                        ' the start of that cell's range.
                        pastedWordRange = wordSelection.Cells(1).Range
                        If pastedWordRange.Characters.Count > 0 Then
                            pastedWordRange.Collapse(MsWord.WdCollapseDirection.wdCollapseStart)
                        End If
                        pastedWordRange.Select()
                        Log.Info("calling PasteSpecial", , "PasteInWordAndResize")
                        ClipboardWrapper.ObsoleteRetryAction(
                            Sub()
                                pastedWordRange.PasteSpecial(, , MsWord.WdOLEPlacement.wdInLine, , pasteType)
                            End Sub)

                        ' After the paste the range is widened to the whole cell, and index stays
                        ' 1, so the first inline shape in the cell is taken as the pasted one.
                        pastedWordRange = pastedWordRange.Cells(1).Range
                    Else
                        ' Outside tables the picture is placed on a paragraph of its own. The next
                        ' character is checked, and a paragraph is added after when it is not a
                        ' paragraph mark; then the previous character is checked, and a paragraph
                        ' is added before when needed.
                        pastedWordRange.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)
                        pastedWordRange.MoveEnd(MsWord.WdUnits.wdCharacter, 1)
                        Dim newLineExists = pastedWordRange.Text <> CARRIAGE_RETURN
                        pastedWordRange.Collapse(MsWord.WdCollapseDirection.wdCollapseStart)
                        If newLineExists Then
                            pastedWordRange.InsertParagraphAfter()
                            pastedWordRange.Collapse(MsWord.WdCollapseDirection.wdCollapseStart)
                        End If
                        pastedWordRange.MoveStart(MsWord.WdUnits.wdCharacter, -1)
                        Dim newLineExistsBefore As Boolean = Not (pastedWordRange.Characters.Item(1).Text = vbCr)
                        pastedWordRange.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)
                        If newLineExistsBefore Then
                            pastedWordRange.InsertParagraphBefore()
                            pastedWordRange.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)
                        End If

                        Log.Info("calling PasteSpecial", , "PasteInWordAndResize")
                        ClipboardWrapper.ObsoleteRetryAction(
                            Sub()
                                pastedWordRange.PasteSpecial(, , MsWord.WdOLEPlacement.wdInLine, , pasteType)
                            End Sub)
                    End If

                    ' The range is stretched back one character to cover the picture just pasted,
                    ' and the last inline shape in it is taken. If that fails, the end is
                    ' stretched forward one character instead.
                    Dim index = 1

                    Try
                        Log.Info("Try to retrieve pasted shape", , "PasteInWordAndResize")
                        pastedWordRange.MoveStart(MsWord.WdUnits.wdCharacter, -1)
                        If Not cursorIsInTable Then index = pastedWordRange.InlineShapes.Count
                        pastedObj = New ExportedWordInlineShape(pastedWordRange.InlineShapes.Item(index))
                    Catch
                        Log.Info("Failed to retrieve the pasted shape at the start of the range, trying at the end")
                        pastedWordRange.MoveEnd(MsWord.WdUnits.wdCharacter, 1)
                        If Not cursorIsInTable Then index = pastedWordRange.InlineShapes.Count
                        pastedObj = New ExportedWordInlineShape(pastedWordRange.InlineShapes.Item(index))
                    End Try

                    Log.Info("Change paragraph format", , "PasteInWordAndResize")
                    ' The picture's paragraph is centred and its first-line indent cleared,
                    ' whatever formatting the surrounding text had.
                    With pastedObj.ContainingRange.ParagraphFormat
                        .Alignment = MsWord.WdParagraphAlignment.wdAlignParagraphCenter
                        .FirstLineIndent = 0
                    End With

                ElseIf TypeOf destShape Is ExportedWordInlineShape Then
                    Log.Info("Proceed with inline destination shape", , "PasteInWordAndResize")
                    ' The pasted picture goes at the start of the existing inline shape's range,
                    ' so that shape's range is selected and then collapsed.
                    sourceDestShape.Select()
                    Dim destRange As MsWord.Range = sourceDestShape.ContainingRange

                    'Raise error if destrange.storytype = wdEndnoteStory

                    If Not CType(destShape, ExportedWordInlineShape).StoryTypeIsSupported() Then
                        Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.UpdateResults.UnsupportedStoryType)
                    End If

                    ' Checked before the range is collapsed, while it still covers the whole
                    ' shape.
                    Dim destRangeIsInTable As Boolean = IsRangeInTable(destRange)

                    destRange.Collapse()

                    Log.Info("calling PasteSpecial", , "PasteInWordAndResize")
                    ClipboardWrapper.ObsoleteRetryAction(
                        Sub()
                            destRange.PasteSpecial(, , MsWord.WdOLEPlacement.wdInLine, , pasteType)
                        End Sub)

                    Log.Info("Try to retrieve pasted shape", , "PasteInWordAndResize")
                    ' The range is stretched back one character to include the pasted picture, and
                    ' inside a table forward as well, before the last inline shape in it is taken.
                    destRange.MoveStart(MsWord.WdUnits.wdCharacter, -1)

                    If destRangeIsInTable Then
                        destRange.MoveEnd(MsWord.WdUnits.wdCharacter, 1)
                    End If

                    Try
                        pastedObj = New ExportedWordInlineShape(destRange.InlineShapes.Item(destRange.InlineShapes.Count))
                    Catch
                        ' Outside a table a second attempt stretches the range forward one
                        ' character; inside a table no retry is made.
                        If Not destRangeIsInTable Then
                            Log.Info("Failed to retrieve the pasted shape at the start of the range, trying at the end")
                            destRange.MoveEnd(MsWord.WdUnits.wdCharacter, 1)
                            pastedObj = New ExportedWordInlineShape(destRange.InlineShapes.Item(destRange.InlineShapes.Count))
                        End If

                    End Try
                Else ' destshape is free shape
                    Log.Info("PasteInWordAndResize: proceed without inline dest shape", , "PasteInWordAndResize")

                    ' Step 1 - Paste range
                    Dim destRange As MsWord.Range = sourceDestShape.ContainingRange
                    Dim cDestFreeShape As ExportedWordFreeShape = CType(destShape, ExportedWordFreeShape)
                    ' The floating picture is anchored at the end of the destination's anchor
                    ' range, so the new shape can be found among the shapes of that paragraph.
                    destRange.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd) ' Ensures the range is between two paragraphs

                    ' IDs of the floating shapes already in the anchor paragraph; after the paste,
                    ' a shape whose ID is not in this list is taken as the new one.
                    Dim oldSelectionShapesIds As List(Of String) = New List(Of String)

                    For Each oldSelectionShape As MsWord.Shape In destRange.Paragraphs(1).Range.ShapeRange
                        oldSelectionShapesIds.Add(oldSelectionShape.ID)

                    Next

                    ' On newer Word the pasted picture may arrive inline even when placed as
                    ' floating, so existing inline anchor IDs are also recorded for comparison.
                    Dim oldSelectionInlineShapesIdsWordXp As New List(Of String)
                    If OfficeVersionHelper.GetMajorVersionNumberWord(wordApp) >= 15 Then '2013 and beyond
                        For Each oldSelectionShape In destRange.Paragraphs(1).Range.InlineShapes
                            oldSelectionInlineShapesIdsWordXp.Add(oldSelectionShape.AnchorID)

                        Next
                    End If
                    ' The destination shape's ID lets the loop below find it again after the
                    ' paste, so its position settings can be copied.
                    Dim oldFreeShapeId As Integer = cDestFreeShape.Shape.ID

                    Log.Info("calling PasteSpecial", , "PasteInWordAndResize")
                    ClipboardWrapper.ObsoleteRetryAction(
                        Sub()
                            destRange.PasteSpecial(, , MsWord.WdOLEPlacement.wdFloatOverText, , pasteType)
                        End Sub)

                    Dim newDestInlineShape As MsWord.Shape = Nothing
                    Log.Info("Try to retrieve pasted shape by comparing shape ids", , "PasteInWordAndResize")

                    Dim newDestNonInlineShape As MsWord.Shape = Nothing

                    ' A match on the old ID refreshes the ByRef destShape with a new wrapper for
                    ' that shape; any ID missing from the snapshot is a new shape, and if there
                    ' are several, the last one wins.
                    For Each NewInst As MsWord.Shape In destRange.Paragraphs(1).Range.ShapeRange
                        If oldFreeShapeId = NewInst.ID Then 'Search for the new shape in all shapes inside a range which contains the whole paragraph
                            newDestInlineShape = NewInst
                            destShape = New ExportedWordFreeShape(NewInst)
                        End If
                        If Not oldSelectionShapesIds.Contains(NewInst.ID) Then
                            newDestNonInlineShape = NewInst
                        End If
                    Next

                    If OfficeVersionHelper.GetMajorVersionNumberWord(wordApp) >= 15 Then
                        If newDestNonInlineShape Is Nothing Then
                            Log.Info("Couldn't find the pasted shape, it might still be inline")
                            ' Fallback when no new floating shape appeared: the first inline shape
                            ' with an unknown anchor ID is converted to a floating shape and used.
                            For Each NewInst In destRange.Paragraphs(1).Range.InlineShapes
                                If Not oldSelectionInlineShapesIdsWordXp.Contains(NewInst.AnchorID) Then
                                    newDestNonInlineShape = NewInst.ConvertToShape
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    Try
                        Log.Info("Copy destination shape position properties", , "PasteInWordAndResize")
                        ' Copies anchoring, wrap type, wrap distances and overlap from the
                        ' destination shape, so the new picture sits in the same layout position.
                        With newDestNonInlineShape
                            .LockAnchor = newDestInlineShape.LockAnchor
                            .WrapFormat.Type = newDestInlineShape.WrapFormat.Type
                            .WrapFormat.DistanceBottom = newDestInlineShape.WrapFormat.DistanceBottom
                            .WrapFormat.DistanceLeft = newDestInlineShape.WrapFormat.DistanceLeft
                            .WrapFormat.DistanceRight = newDestInlineShape.WrapFormat.DistanceRight
                            .WrapFormat.DistanceTop = newDestInlineShape.WrapFormat.DistanceTop
                            .WrapFormat.AllowOverlap = newDestInlineShape.WrapFormat.AllowOverlap
                            ' Not every wrap type accepts a Side value, so failures here are
                            ' ignored.
                            Try
                                .WrapFormat.Side = newDestInlineShape.WrapFormat.Side
                            Catch
                            End Try

                            ' Relative placement is tried first; if setting it throws, the
                            ' absolute Left is copied instead. The vertical block below works the
                            ' same way with Top.
                            Try
                                .RelativeHorizontalPosition = newDestInlineShape.RelativeHorizontalPosition
                                If newDestInlineShape.LeftRelative = -999999 Then ' This case occurs with legacy Word (before Word 14)
                                    .Left = newDestInlineShape.Left
                                Else
                                    .LeftRelative = newDestInlineShape.LeftRelative
                                End If
                            Catch
                                .Left = newDestInlineShape.Left
                            End Try

                            Try
                                .RelativeVerticalPosition = newDestInlineShape.RelativeVerticalPosition
                                If newDestInlineShape.TopRelative = -999999 Then ' This case occurs with legacy Word (before Word 14)
                                    .Top = newDestInlineShape.Top
                                Else
                                    .TopRelative = newDestInlineShape.TopRelative
                                End If
                            Catch
                                .Top = newDestInlineShape.Top
                            End Try
                        End With
                    Catch ex As Exception
                        ' Any failure while copying positions, including a destination or new
                        ' shape that was not found, is logged and shown as a warning, and the
                        ' export continues.
                        Log.[Error]("Failed to copy destination shape position properties, warn user and continue", ex)
                        UserDialog.ShowMsgBox("Warning, LorviLin failed to copy positioning options, please check the formatting of the exported shape in your document.", MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
                    End Try

                    pastedObj = New ExportedWordFreeShape(newDestNonInlineShape)


                End If

                'Resize
                Log.Info("Select pasted shape and adjust dimensions", , "PasteInWordAndResize")
                ' Width is set with the aspect ratio locked, so the height follows; unlike the
                ' PowerPoint path, there is no clamping to page size here.
                pastedObj.Select()


                pastedObj.LockAspectRatio = True
                pastedObj.Width = desiredWidth

                Log.Info("Success, record import source", , "PasteInWordAndResize")

                ' Link information is written on the final pasted object before the undo record is
                ' closed.
                Dim lorviLinLink As New LinkStoredInformation(Me, pictureAppearance)
                lorviLinLink.RecordImportSource(pastedObj)

                ToolsWord.TryToEndCustomRecord(wordApp, True, Messages.Instance.Word.UndoRecord.Export)

                Return pastedObj

            Finally
                ' Runs on every exit, including exceptions, so Word's wrap setting is left as it
                ' was before a bitmap paste.
                If prevPictureWrapType IsNot Nothing Then
                    wordApp.Options.PictureWrapType = prevPictureWrapType.Value
                End If
            End Try

        End Function

        ''' <summary>
        ''' Scans every table in the document and returns True when the range lies within one of
        ''' them; time grows with the number of tables.
        ''' </summary>
        Private Shared Function IsRangeInTable(rng As MsWord.Range) As Boolean
            Dim doc = rng.Document
            For Each tbl As MsWord.Table In doc.Tables
                Dim tblRng = tbl.Range
                If rng.InRange(tblRng) Then Return True
            Next
            Return False
        End Function

        Public Function UpdateWordText(fieldWrapper As ExportedWordField, text As String, pictureAppearance As XlPictureAppearance) As MsWord.Field Implements IImportSource.UpdateWordText
            ' Text is formatted for Word first, then the field is rewritten with fresh link
            ' information, and the refreshed result field is returned.
            text = TextFormatter.PrepareTextForWord(text)
            fieldWrapper.WriteText(text, LinkInformationStringConverter.ImportInfoToString(New LinkStoredInformation(Me, pictureAppearance)))
            Return fieldWrapper.ResultField
        End Function

        Public Function PasteTextInWord(selection As MsWord.Selection, text As String, pictureAppearance As XlPictureAppearance) As MsWord.Field Implements IImportSource.PasteTextInWord
            Dim wordApp As MsWord.Application = selection.Application

            ToolsWord.TryToStartCustomRecord(wordApp, Messages.Instance.Word.UndoRecord.Export)

            ' get target field
            Dim existingField As MsWord.Field = ToolsWord.GetContainingField(selection)
            If existingField IsNot Nothing Then existingField.Delete()

            'Create field and inset text
            text = TextFormatter.PrepareTextForWord(text)

            Dim targetTextRange = GetTargetTextRange(selection)
            ' A new field is created at the target range from the selection, holding the prepared
            ' text and this source's serialized link information.
            Dim newField As ExportedWordField = ExportedWordField.CreateLorviLinField(targetTextRange, text, LinkInformationStringConverter.ImportInfoToString(New LinkStoredInformation(Me, pictureAppearance)))

            ToolsWord.TryToEndCustomRecord(wordApp, True, Messages.Instance.Word.UndoRecord.Export)

            Return newField.ResultField
        End Function

#End Region

#Region "Common"

        Public Function ResizeBeforeExport(newWidth As Single, newHeight As Single) As Boolean Implements IImportSource.ResizeBeforeExport
            ' Requested sizes are divided by the configured ratio before the subclass resizes:
            ' with ratio 2, 400 x 300 becomes 200 x 150.
            Dim resizeRatio As Single = CSng(EffectiveSettings.Instance.ExportResizeRatio)
            newWidth /= resizeRatio
            newHeight /= resizeRatio
            Return SpecificResizeBeforeExport(newWidth, newHeight)
        End Function

        Public Shared Function GetChartSource(chart As Microsoft.Office.Interop.Excel.Chart, Optional id As ExportID = Nothing) As IImportSource
            ' An embedded chart (parent is a ChartObject) and a chart sheet get different source
            ' classes. A supplied id is used as is, with its type left unchanged.
            Dim chartHolder = chart.Parent
            If TypeOf chartHolder Is ChartObject Then

                If id Is Nothing Then
                    id = New ExportID(ExportTypes.ChartObject)
                End If

                Return New ChartObjectSource(id, chart)
            End If

            If id Is Nothing Then
                id = New ExportID(ExportTypes.Chart)
            End If

            Return New ChartSource(id, chart)
        End Function

        Public Shared Function GetRangeSource(rng As Microsoft.Office.Interop.Excel.Range, wbTextExportType As Exporter.TextExportType, Optional id As ExportID = Nothing, Optional initialRangeState As InitialRangeState = Nothing) As IImportSource

            ' The workbook's text export mode picks the source: Text gives a cell source, Image a
            ' range picture, and Table range content; the last two also receive the initial range
            ' state.
            Select Case wbTextExportType
                Case Exporter.TextExportType.Text
                    id = GetExportID(id, ExportTypes.CellContent)
                    Return New CellSource(id, rng)

                Case Exporter.TextExportType.Image
                    id = GetExportID(id, ExportTypes.Range)
                    Return New RangeSource(id, rng, initialRangeState)

                Case Exporter.TextExportType.Table
                    id = GetExportID(id, ExportTypes.RangeContent)
                    Return New ExcelExport.Source.RangeContentSource(id, rng, initialRangeState)



                Case Else
                    ' Any other export mode is rejected with an exception instead of a default
                    ' source.
                    Throw New System.ComponentModel.InvalidEnumArgumentException("GetRangeSource")

            End Select

        End Function

        Private Shared Function GetExportID(id As ExportID, exportType As ExportTypes) As ExportID
            ' Without an id a new one is created; a supplied id has its ExportType overwritten in
            ' place, so the caller's object changes too.
            If id Is Nothing Then
                Return New ExportID(exportType)
            End If
            id.ExportType = exportType
            Return id
        End Function

        Public Shared Function GetWorksheetId(worksheet As Worksheet) As String
            ' The sheet name is used as the id, so renaming a sheet changes the id of its sources.
            Return worksheet.Name
        End Function

        Public Shared Function GetWorksheetId(chartSheet As Microsoft.Office.Interop.Excel.Chart) As String
            Return chartSheet.Name
        End Function
#End Region

#Region "IDisposable Support"

        Friend Sub Dispose() Implements IImportSource.Dispose
            ' Subclass cleanup runs first, while the workbook reference is still set, and the
            ' workbook COM object is released afterwards.
            SpecificDispose()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_wb)
            _wb = Nothing
        End Sub

        ''' <summary>
        ''' Checks run in this order: protection, workbook marked final, an optional offer to
        ''' unhide, then visibility. For example, a hidden sheet whose unhide is declined yields
        ''' SourceIsHidden.
        ''' </summary>
        Friend Overridable Function GetAvailability(ByRef makeSheetsVisible As Boolean?) As SourceAvailability Implements IImportSource.GetAvailability
            If Not ProtectionAllowsUpdate() Then
                Log.Info("Update impossible because of source workbook protection", , "GetAvailability")
                Return New SourceAvailability(SourceAvailability.SourceAvailabilityType.SourceSheetProtected)
            End If
            If Wb.Final Then
                Log.Info("Update impossible because source workbook is marked as final", , "GetAvailability")
                Return New SourceAvailability(SourceAvailability.SourceAvailabilityType.SourceWbFinal)
            End If
            MakeWorkSheetVisibleIfNeeded(makeSheetsVisible)


            If IsInHiddenWorksheet Then
                Log.Info("Update impossible because source is in hidden sheet", , "GetAvailability")
                Return New SourceAvailability(SourceAvailability.SourceAvailabilityType.SourceIsHidden)
            End If
            Return New SourceAvailability(SourceAvailability.SourceAvailabilityType.Available)
        End Function

        Public Sub MakeWorkSheetVisibleIfNeeded(ByRef makeSheetsVisible As Boolean?) Implements IImportSource.MakeWorkSheetVisibleIfNeeded


            ' Nothing to do for a visible sheet, and makeSheetsVisible is left unchanged.
            If SheetVisibility = XlSheetVisibility.xlSheetVisible Then
                Return
            End If

            ' When no answer is stored yet, the user is asked on the main thread and the reply is
            ' written back through ByRef, so later sources that share the same variable reuse it
            ' without asking again.
            If Not makeSheetsVisible.HasValue Then
                makeSheetsVisible = Engine.Instance.MainThreadDispatcher.Invoke(
                    Function()
                        Dim warningParameters = New UserWarningParameters(
                            Messages.Instance.ExcelWordPptLink.WrongExcelSelection.TitleConfirmShowSourceSheet,
                            Messages.Instance.ExcelWordPptLink.WrongExcelSelection.AskToShowHiddenSource).WithCustomConfirmButtonText(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.UnhideAndUpdate)

                        Dim userChoice = NinjectHelpers.NinjectKernel.Get(Of IUserPromptService)().Warn(warningParameters)

                        Return userChoice = LorviLinTheme.Windows.Message.UserChoices.Confirmation
                    End Function)

            End If

            ' A declined unhide leaves the sheet hidden; GetAvailability then reports the source
            ' as hidden.
            If makeSheetsVisible.Value = False Then
                Return
            End If
            ' Failures when showing the sheet, such as workbook structure protection, are turned
            ' into a user-facing error with the original exception attached.
            Try
                SheetVisibility = XlSheetVisibility.xlSheetVisible
            Catch ex As Exception
                Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SheetHiddenAndCannotBeShown, ex)
            End Try

        End Sub

#End Region

    End Class

End Namespace
