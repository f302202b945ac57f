' Wraps a Word selection so that Excel-to-Word links can be found, refreshed and reported, and so
' that the room available for a pasted object can be measured. At construction it records the
' single selected picture, if there is one, and ContainingRange, IsDeleted and the space methods
' use that picture instead of the raw selection. Link discovery gathers floating shapes, inline
' shapes and fields according to the selection type. The update flow then runs the shared updater,
' pairs the results with their links, and reports them with a toast, a message box with an option
' to open the source, or the update-all window. It finally releases every link's exported data.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.ExcelExport.UpdateAll
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports Word = Microsoft.Office.Interop.Word

Namespace ImportExcel.OfficeObjectsWrappers
    ''' <summary>
    ''' Defines external properties and methods to expose in Word only
    ''' </summary>
    Friend Class WordSelectionWrapper
        Implements IDestAppSelection

#Region "Properties"

        Public ReadOnly Property ExportDestination As ExportDestination Implements IDestAppSelection.ExportDestination
        Public ReadOnly Property ApplicationWrapper As IOfficeApplicationWrapper Implements IDestAppSelection.ApplicationWrapper
        Friend ReadOnly Property Shape As ExportedData.IExportedWordShape
        Friend ReadOnly Property Selection As MsWord.Selection

        ''' <summary>
        ''' Returns the range of the single selected picture when there is one, so space measurement
        ''' and page setup follow the picture instead of the cursor; otherwise returns the
        ''' selection's own range.
        ''' </summary>
        Public ReadOnly Property ContainingRange As MsWord.Range
            Get
                If Shape IsNot Nothing Then
                    Return Shape.ContainingRange
                Else
                    Return Selection.Range
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The shape is resolved once here, so later changes to the Word selection do not change
        ''' Shape or ContainingRange for this instance.
        ''' </summary>
        Public Sub New(selection As MsWord.Selection)
            Me.Selection = selection
            ExportDestination = ExportDestination.Word
            ApplicationWrapper = New WordApplicationWrapper(selection.Application)
            Shape = GetSelectedShape(selection)
        End Sub

        ''' <summary>
        ''' The one picture the selection holds, which an export replaces: an inline one or a
        ''' floating one; Nothing for any other selection.
        ''' </summary>
        Private Shared Function GetSelectedShape(selection As MsWord.Selection) As ExportedData.IExportedWordShape
            ' Word collections are 1-based, so index 1 is the only item when Count is 1; a
            ' multi-picture selection falls through to Nothing.
            Select Case selection.Type
                Case MsWord.WdSelectionType.wdSelectionInlineShape
                    If selection.InlineShapes.Count = 1 Then Return New ExportedWordInlineShape(selection.InlineShapes(1))
                Case MsWord.WdSelectionType.wdSelectionShape
                    ' TryGetShapeRange may give Nothing, which is checked before Count is read.
                    Dim shapes = ToolsWord.TryGetShapeRange(selection)
                    If shapes IsNot Nothing AndAlso shapes.Count = 1 Then Return New ExportedWordFreeShape(shapes(1))
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Get links that are selected in the document
        ''' </summary>
        Public Function GetSelectedLinks() As IEnumerable(Of LorviLinLinkBase) Implements IDestAppSelection.GetSelectedLinks
            Dim links As New List(Of LorviLinLinkBase)

            ' Text-like selection types may contain both kinds of pictures, so both are scanned; a
            ' pure shape or inline-shape selection scans only its own kind, and any other type
            ' yields only fields.
            Select Case Selection.Type
                Case MsWord.WdSelectionType.wdSelectionIP,
                     MsWord.WdSelectionType.wdSelectionNormal,
                     MsWord.WdSelectionType.wdSelectionColumn,
                     MsWord.WdSelectionType.wdSelectionRow,
                     MsWord.WdSelectionType.wdSelectionBlock
                    AddFreeShapes(links)
                    AddInlineShapes(links)
                Case MsWord.WdSelectionType.wdSelectionShape
                    AddFreeShapes(links)
                Case MsWord.WdSelectionType.wdSelectionInlineShape
                    AddInlineShapes(links)
            End Select

            ' Fields are added for every selection type, after all shape links.
            AddFields(links)

            Return links
        End Function

        Private Sub AddFreeShapes(links As List(Of LorviLinLinkBase))
            Dim shapes = ToolsWord.TryGetShapeRange(Selection)

            If shapes Is Nothing OrElse shapes.Count <= 0 Then
                Exit Sub
            End If

            ' Each shape is wrapped, and only those that TryToCastAsLink recognises as links are
            ' kept.
            For Each shape As MsWord.Shape In shapes
                AddShapeImportIfValid(links, New ExportedWordFreeShape(shape))
            Next
        End Sub

        Private Sub AddInlineShapes(links As List(Of LorviLinLinkBase))
            Dim inlineShapes = Selection.InlineShapes

            If inlineShapes.Count <= 0 Then
                Exit Sub
            End If

            For Each inlineShape As MsWord.InlineShape In inlineShapes
                AddShapeImportIfValid(links, New ExportedWordInlineShape(inlineShape))
            Next
        End Sub

        Private Shared Sub AddShapeImportIfValid(links As List(Of LorviLinLinkBase), exportedWordShape As IExportedWordShape)
            ' A non-Nothing result means the shape carries link data; anything else is silently
            ' skipped.
            Dim ImportedWordShape = LorviLinLinkWordShape.TryToCastAsLink(exportedWordShape)

            If ImportedWordShape IsNot Nothing Then links.Add(ImportedWordShape)
        End Sub

        Private Sub AddFields(links As List(Of LorviLinLinkBase))
            Dim fields = ToolsWord.GetSelectedFields(Selection)

            ' Each selected field becomes a link only when TryToCastAsLink recognises it.
            For Each field In fields
                Dim ImportedWordField = LorviLinLinkWordText.TryToCastAsLink(field)
                If ImportedWordField IsNot Nothing Then links.Add(ImportedWordField)
            Next
        End Sub

        ''' <summary>
        ''' Reports the outcome by case: with every result Ok a success toast is shown; with exactly
        ''' one link that failed, the single-failure path runs; with several links and any failure,
        ''' the update-all window opens. Exported data is released afterwards in every case that
        ''' reaches the end.
        ''' </summary>
        Sub UpdateSelectionAndDisplayResult(sourceFinder As SourceFinder)
            Dim updatedImports = UpdateSelection()

            If updatedImports.Any(Function(p) p.Value.Result <> UpdateResult.Ok) Then
                If updatedImports.Count = 1 Then
                    Me.TreatSingleUpdateFailure(updatedImports, sourceFinder)
                Else
                    DisplayMultiUpdateFailure(updatedImports)
                End If
            Else
                ShowSuccessMessage()
            End If

            ReleaseLinks(updatedImports)
        End Sub

        ''' <summary>
        ''' Throws ErrorMessageException before any update when nothing linkable is selected; the
        ''' caller sees that exception and no release is needed.
        ''' </summary>
        Private Function UpdateSelection(Optional handler As Specialized.NotifyCollectionChangedEventHandler = Nothing) As Dictionary(Of LorviLinLinkBase, UpdateResultDetail)
            Dim links = GetSelectedLinks.ToList

            If links.Count = 0 Then Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.NoFieldOrShapeSelected)

            ' The updater reports into this observable collection, so an optional handler can
            ' follow results as they arrive.
            Dim updatedImports As New ObjectModel.ObservableCollection(Of UpdateResultDetail)
            AddHandler updatedImports.CollectionChanged, handler

            ' Get All Excel instances currently open
            Dim excelApps = ExcelAppFinder.GetExcelObjects()

            ' Update imports
            LorviLinLinkBase.UpdateHideCommentsAndDeactivate(excelApps, links, updatedImports, False, False, Nothing)

            Dim resultDictionary As New Dictionary(Of LorviLinLinkBase, UpdateResultDetail)

            ' Results are paired with links by position, so the updater must append one result per
            ' link in the links order; a link with no matching index is left out of the
            ' dictionary.
            For updateIndex = 0 To updatedImports.Count - 1
                resultDictionary.Add(links(updateIndex), updatedImports(updateIndex))
            Next

            Return resultDictionary
        End Function

        Private Sub TreatSingleUpdateFailure(updatedImports As Dictionary(Of LorviLinLinkBase, UpdateResultDetail), sourceFinder As SourceFinder)
            ' Single throws unless the dictionary holds exactly one entry, which the caller
            ' guarantees by checking Count first.
            Dim updatedImport = updatedImports.Single
            Dim updateResultDetail = updatedImport.Value

            If updateResultDetail.Result = UpdateResult.NoSource Then
                ' For a missing source, the user is first asked whether to open the last known
                ' source file; success or cancellation ends handling with no error box.
                Dim fileOpener As New SourceFileOpener(True, Function() HasUserConfirmed(), True, False)

                Select Case fileOpener.Open(updatedImport.Key)
                    Case OpenSourceFileResult.Success,
                         OpenSourceFileResult.CancelledByUser
                        Return
                End Select
            End If

            ' Any other open result, and every other failure, falls through to the error message.
            DisplayErrorMessage(updateResultDetail)

            ' Author locking and unsupported story types cannot be solved by locating another
            ' source, so the source finder is launched only for the remaining failures.
            Dim launchSourceFinder = updateResultDetail.Result <> UpdateResult.AuthorLockingInWord AndAlso
                                     updateResultDetail.Result <> UpdateResult.UnsupportedStoryType

            If launchSourceFinder Then sourceFinder.LaunchSourceFinder(Selection)
        End Sub

        Private Shared Sub DisplayErrorMessage(updateResultDetail As UpdateResultDetail)
            LorviLin.Common.UserDialog.ShowMsgBox(GetUserFriendlyText(updateResultDetail), vbExclamation Or vbMsgBoxSetForeground,
                                                 Messages.Instance.ExcelWordPptLink.UpdateFailed)
        End Sub

        ''' <summary>
        ''' Maps each result to its localized text; unavailable sources use the text carried by the
        ''' result detail, Ok gives an empty string, and an unlisted value throws
        ''' InvalidEnumArgumentException.
        ''' </summary>
        Private Shared Function GetUserFriendlyText(updateResultDetail As UpdateResultDetail) As String
            Select Case updateResultDetail.Result
                Case UpdateResult.DateConflict
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.DateConflict
                Case UpdateResult.MultipleSourcesConflict
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.MultipleSourceConflict
                Case UpdateResult.NoSource
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.NoSource
                Case UpdateResult.AuthorLockingInWord
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.AuthorLocking
                Case UpdateResult.SingleSourceUnavailable
                    Return updateResultDetail.SourceAvailability.UserFriendlyText
                Case UpdateResult.UnsupportedStoryType
                    Return Messages.Instance.ExcelWordPptLink.UpdateResults.UnsupportedStoryType
                Case UpdateResult.Ok
                    Return ""
                Case Else
                    Throw New InvalidEnumArgumentException("Result")
            End Select
        End Function

        Private Sub DisplayMultiUpdateFailure(updatedImports As Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
            ' Hands every link and its result to the update-all window, including those that
            ' succeeded.
            UpdateAllManager.OpenWindow(Me, updatedImports, New ExcelExport.UpdateAll.ExcelLinkManagerService.WordExcelLinkManagerService)
        End Sub

        ''' <summary>
        ''' Returns at once if the user chose to hide the message; ticking the toast's checkbox
        ''' stores that choice, so later successful updates show no toast.
        ''' </summary>
        Public Shared Sub ShowSuccessMessage()
            If LocalSettings.UserSettings.Instance.HideXlsWordLinkUpdateSuccessMsg Then Exit Sub

            Dim toasterDisplayer = Tools.NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)
            Dim headerText = ""
            Dim bodyText = Messages.UpdateSuccessWindow.UpdateSuccessBodyText
            Dim checkboxText = Messages.UpdateSuccessWindow.DoNotDisplayCheckBox
            Dim checkCallback = Sub(isChecked As Boolean)
                                    LocalSettings.UserSettings.Instance.HideXlsWordLinkUpdateSuccessMsg = isChecked
                                End Sub
            Dim toasterVM As New ToasterWithCheckBoxViewModel(headerText, bodyText, checkboxText, checkCallback)

            toasterDisplayer.Display(toasterVM, Nothing)
        End Sub

        ''' <summary>
        ''' Each key's exported data is released once after reporting, so the links must not be used
        ''' afterwards.
        ''' </summary>
        Private Shared Sub ReleaseLinks(updatedImports As Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
            For Each link In updatedImports.Keys
                link.ExportedData.Release()
            Next
        End Sub

        Private Shared Function HasUserConfirmed() As Boolean
            ' True only when the user clicks OK; Cancel or closing the box counts as refusal.
            Return UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.OpenPreviousExcelSource,
                                         vbOKCancel,
                                         Messages.Instance.ExcelWordPptLink.OpenLastSource) = MsgBoxResult.Ok
        End Function

        Public Function IsCompatibleWithTextExport() As Boolean Implements IDestAppSelection.IsCompatibleWithTextExport
            ' True for a text selection, or for a single shape whose text range can be reached.
            Return Selection.IsText OrElse IsShapeSelectionValid()
        End Function

        Private Function IsShapeSelectionValid() As Boolean
            Return Selection.IsShape AndAlso
                   Selection.SaferShapes.Count = 1 AndAlso
                   Selection.SaferShapes.Single.TryHasTextRange()
        End Function

        Public Function IsCompatibleWithImageExport() As Boolean Implements IDestAppSelection.IsCompatibleWithImageExport
            ' Image export is refused only when the selection lies in a header or footer story; a
            ' selection with no range is accepted.
            Return Selection.Range Is Nothing OrElse Not ToolsWord.RangeStoryTypeIsHeaderOrFooter(Selection.Range.StoryType)
        End Function

        ''' <summary>
        ''' Reading any property of a deleted Word object raises a COM error, so a failed read of
        ''' the shape name or selection type is taken as deletion; any exception here counts as
        ''' deleted.
        ''' </summary>
        Public Function IsDeleted() As Boolean Implements IDestAppSelection.IsDeleted
            Try
                If Shape IsNot Nothing Then
                    Dim shapeName = Shape.Name ' Check if Shape is not deleted
                Else
                    Dim selectionType = Selection.Type
                End If
            Catch
                Return True
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Checks in this order: inside a table the cell bounds apply, then a selected picture's
        ''' own size, then the page or column width; any failure is logged and Nothing is returned.
        ''' </summary>
        Public Function TryGetAvailableSpace() As (Width As Single, Height As Single)?
            Try
                Dim selectionRange = Selection.Range

                selectionRange.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)

                If CBool(Selection.Information(MsWord.WdInformation.wdWithInTable)) Then
                    Return GetAvailableSpaceInTable()
                ElseIf Shape IsNot Nothing Then
                    Return (Shape.Width, Shape.Height)
                Else
                    Return GetAvailableSpaceInContainingRange()
                End If
            Catch ex As Exception
                Log.Error("couldn't get available space in Word", ex)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Height is never assigned here, so the tuple always carries a height of 0 with the
        ''' computed width.
        ''' </summary>
        Public Function GetAvailableSpaceInContainingRange() As (Width As Single, Height As Single)?
            ' A column is considered as a paper where text flows. Inside columns, margins are set as line breaks to the next column
            ' or the next page
            ' No bottom margin is set in columns.
            Dim pageSetup = ContainingRange.PageSetup
            Dim availableWidth As Single, availableHeight As Single
            Dim textColumns = pageSetup.TextColumns

            ' With several columns, the cursor's x position measured from the left margin picks
            ' the column, and that column's width is used.
            If textColumns.Count > 1 Then
                Dim currentColumnLeftPosition = CInt(pageSetup.LeftMargin)
                Dim selectionPosX = CInt(ContainingRange(MsWord.WdInformation.wdHorizontalPositionRelativeToPage))
                ' GetCurrentColumnNumber can return Count + 1 when the position lies past every
                ' column; Item then fails and TryGetAvailableSpace logs it and returns Nothing.
                Dim currentColumnNumber = GetCurrentColumnNumber(textColumns, selectionPosX - currentColumnLeftPosition)

                availableWidth = textColumns.Item(currentColumnNumber).Width
            Else
                If EnvironmentDetector.IsRunningFromTests Then Threading.Thread.Sleep(1000) 'when word active window is not word, selection.get_pageSetup can be imprecise on value

                ' Single column example: page width 612, margins 72 and 72, no paragraph indents
                ' gives 612 - 72 - 72 - 0 - 0 = 468 points.
                availableWidth = pageSetup.PageWidth
                availableWidth = availableWidth - pageSetup.LeftMargin
                availableWidth = availableWidth - pageSetup.RightMargin

                If EnvironmentDetector.IsRunningFromTests Then Threading.Thread.Sleep(1000) 'when word active window is not word, selection.get_pageSetup can be imprecise on value

                availableWidth = availableWidth - ContainingRange.Paragraphs(1).LeftIndent 'the selectionIP can be out of the border paragraph become of the previous table. Then there is enough space to display the pic
                availableWidth = availableWidth - ContainingRange.Paragraphs(1).RightIndent
            End If

            Return (availableWidth, availableHeight)
        End Function

        Private Function GetAvailableSpaceInTable() As (Width As Single, Height As Single)?
            Dim selectionRange = Selection.Range
            ' Only the first selected cell is measured. Its width minus both paddings and the
            ' first paragraph's indents is the usable width, for example 200 - 5.4 - 5.4 - 0 - 0 =
            ' 189.2.
            Dim firstCell = Selection.Cells.Item(1)
            Dim availableWidth = firstCell.Width - firstCell.LeftPadding - firstCell.RightPadding -
                                 selectionRange.Paragraphs(1).LeftIndent - selectionRange.Paragraphs(1).RightIndent

            ' if row is in autofit, rowheight will be reset to its smaller possible height by Word. No resizing is needed then.
            firstCell.HeightRule = MsWord.WdRowHeightRule.wdRowHeightAtLeast

            ' The rule was just set to at least, so this branch measures height from row
            ' positions; the exact-height branch subtracts paddings from the cell height.
            If firstCell.HeightRule <> MsWord.WdRowHeightRule.wdRowHeightExactly Then
                Dim availableHeight = TryGetAvailableHeight(firstCell)

                Return (availableWidth, availableHeight)
            Else
                Dim availableHeight = firstCell.Height - firstCell.TopPadding - firstCell.BottomPadding

                Return (availableWidth, availableHeight)
            End If
        End Function

        ''' <summary>
        ''' Height is the vertical gap from the top of the cell's row to the top of the next row, or
        ''' of the range just after the table when the row is last, minus the cell's paddings; for
        ''' example 300 - 200 - 0 - 0 = 100. A negative gap gives 0.
        ''' </summary>
        Private Function TryGetAvailableHeight(firstSelectedCell As MsWord.Cell) As Single
            Try
                Dim table = Selection.Tables.Item(1)
                Dim lastRowIndex = firstSelectedCell.RowIndex
                Dim nextCellTopPosition As Single

                If table.Rows.Count <> lastRowIndex Then
                    nextCellTopPosition = CSng(table.Rows.Item(lastRowIndex + 1).Range(MsWord.WdInformation.wdVerticalPositionRelativeToPage))
                Else
                    nextCellTopPosition = CSng(table.Range.Next()(MsWord.WdInformation.wdVerticalPositionRelativeToPage))
                End If

                Dim firstCellTopPosition = CSng(table.Rows.Item(lastRowIndex).Range(MsWord.WdInformation.wdVerticalPositionRelativeToPage))
                Dim availableHeight = nextCellTopPosition - firstCellTopPosition - firstSelectedCell.TopPadding - firstSelectedCell.BottomPadding

                Return If(availableHeight > 0, availableHeight, 0)
            Catch ex As Exception
                Log.Error("Failed to retrieve height because destination table is in auto-sizing. The chart will keep its original height", Nothing)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Walks the columns, adding up their widths, until one spans the position. For widths 200
        ''' and 200 and position 250, column 1 covers 0 to 200 so the walk moves on; column 2 covers
        ''' 200 to 400 and 2 is returned. Spacing between columns is not counted.
        ''' </summary>
        Private Shared Function GetCurrentColumnNumber(textColumns As MsWord.TextColumns, leftPosition As Integer) As Integer
            Dim currentColumnWidth As Integer
            Dim column As Integer = 1

            While column <= textColumns.Count AndAlso (leftPosition < currentColumnWidth OrElse leftPosition >= currentColumnWidth + textColumns.Item(column).Width)
                currentColumnWidth = currentColumnWidth + CInt(textColumns.Item(column).Width)
                column = column + 1
            End While

            Return column
        End Function

    End Class
End Namespace
