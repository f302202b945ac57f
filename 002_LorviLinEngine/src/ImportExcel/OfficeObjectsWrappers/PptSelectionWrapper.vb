' Wraps a PowerPoint selection as an export destination, deciding whether it can take text or
' image exports and collecting the Excel links it holds. Links come from shapes and tables, found
' on selected slides or shapes and expanded into inner shapes, and from hyperlinks in selected
' text. UpdateSelectionAndDisplayResult updates those links against running Excel instances. It
' then shows a success toaster, or on failure offers to reopen the source and opens the link
' manager or update-all window. Slide, shape and snapshot are set only by the four-argument
' constructor and stay Nothing otherwise.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ExcelExport.UpdateAll
Imports LorviLin.Engine.ExcelExport.LorviLinLink
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.PowerPoint
Imports _Application = Microsoft.Office.Interop.PowerPoint.Application
Imports Shape = Microsoft.Office.Interop.PowerPoint.Shape
Imports Selection = Microsoft.Office.Interop.PowerPoint.Selection
Imports System.Runtime.Versioning

Namespace ImportExcel.OfficeObjectsWrappers
    Public Class PptSelectionWrapper
        Implements IDestAppSelection

        Public ReadOnly Property ApplicationWrapper As IOfficeApplicationWrapper _
            Implements IDestAppSelection.ApplicationWrapper
        Public ReadOnly Property Shape As Shape
        Public ReadOnly Property ShapeSnapshot As PowerPoint.ContextualMenu.ExcelLinkContextualMenu.IShapeSnapshot
        Public ReadOnly Property ActiveSlide As Slide
        Public ReadOnly Property Selection As Selection

        Public ReadOnly Property ExportDestination As ExportDestination = ExportDestination.Powerpoint _
            Implements IDestAppSelection.ExportDestination

        ''' <summary>
        ''' The ByRef arguments are only read. The selection-only constructor runs first, so
        ''' Selection and ApplicationWrapper are set before the other three properties.
        ''' </summary>
        Public Sub New(
                ByRef slide As Slide,
                ByRef shape As Shape,
                ByRef shapeSnapshot As PowerPoint.ContextualMenu.ExcelLinkContextualMenu.IShapeSnapshot,
                ByRef selection As Selection
            )
            Me.New(selection)

            Me.ActiveSlide = slide
            Me.Shape = shape
            Me.ShapeSnapshot = shapeSnapshot
        End Sub

        Public Sub New(selection As Selection)
            Me.Selection = selection
            ' The wrapper is built from the selection's own Application, so a Nothing selection
            ' fails here.
            ApplicationWrapper = New PowerPointApplicationWrapper(Me.Selection.Application)
        End Sub

        ''' <summary>
        ''' A Nothing snapshot rules out text export, and AndAlso stops the helpers below from
        ''' reading it in that case.
        ''' </summary>
        Public Function IsCompatibleWithTextExport() As Boolean Implements IDestAppSelection.IsCompatibleWithTextExport
            Return ShapeSnapshot IsNot Nothing AndAlso
                   (
                        (Me.IsTextSelectionValid()) OrElse
                        (Me.IsShapeSelectionValid())
                   )
        End Function

        ''' <summary>
        ''' A text-cursor selection qualifies when the snapshot is an auto shape, placeholder, text
        ''' box, table or group.
        ''' </summary>
        Private Function IsTextSelectionValid() As Boolean
            Return (
                   Me.Selection.Type = PpSelectionType.ppSelectionText AndAlso
                   (ShapeSnapshot.Type = MsoShapeType.msoAutoShape OrElse
                    ShapeSnapshot.Type = MsoShapeType.msoPlaceholder OrElse
                    ShapeSnapshot.Type = MsoShapeType.msoTextBox OrElse
                    ShapeSnapshot.Type = MsoShapeType.msoTable OrElse
                    ShapeSnapshot.Type = MsoShapeType.msoGroup)
                   )
        End Function

        ''' <summary>
        ''' A whole-shape selection allows fewer types than a text selection, with no tables or
        ''' groups, and its snapshot must also expose a TextRange.
        ''' </summary>
        Private Function IsShapeSelectionValid() As Boolean
            Return (
                   Me.Selection.Type = PpSelectionType.ppSelectionShapes AndAlso
                   ShapeSnapshot.TextRange IsNot Nothing AndAlso
                   (ShapeSnapshot.Type = MsoShapeType.msoAutoShape OrElse
                    ShapeSnapshot.Type = MsoShapeType.msoPlaceholder OrElse
                    ShapeSnapshot.Type = MsoShapeType.msoTextBox)
                   )
        End Function

        ''' <summary>
        ''' Reading Name is only a probe: any exception from the COM shape, or from Shape being
        ''' Nothing, is treated as the shape being gone.
        ''' </summary>
        Public Function IsDeleted() As Boolean Implements IDestAppSelection.IsDeleted
            Try
                Dim _discard As String = Me.Shape.Name
            Catch
                Return True
            End Try
            Return False
        End Function

        Public Function IsCompatibleWithImageExport() As Boolean Implements IDestAppSelection.IsCompatibleWithImageExport
            'No condition required
            Return True
        End Function

        Public Function GetSelectedLinks() As IEnumerable(Of LorviLinLinkBase) Implements IDestAppSelection.GetSelectedLinks
            Return GetShapeAndTableLinks(Me.Selection).Concat(GetSelectedTextLinks(Me.Selection))
        End Function

        Private Shared Function GetShapeAndTableLinks(selection As Selection) As IEnumerable(Of LorviLinLinkBase)
            ' With slides selected, every shape on each slide is scanned; with shapes or text
            ' selected, the selected shapes are scanned; any other selection type yields no shape
            ' links.
            Select Case selection.Type
                Case PpSelectionType.ppSelectionSlides
                    Dim slides As IList(Of Slide) = selection.SaferSlides()

                    Return slides.SelectMany(Function(slide) GetShapeAndTableLinks(slide.ShapeList))
                Case PpSelectionType.ppSelectionShapes, PpSelectionType.ppSelectionText
                    Return GetShapeAndTableLinks(selection.SaferSelectedShapes())

                Case Else
                    Return Enumerable.Empty(Of LorviLinLinkBase)()
            End Select
        End Function

        Private Shared Function GetSelectedTextLinks(selection As Selection) _
            As IEnumerable(Of LorviLinLinkPowerPointText)
            ' Hyperlinks that TryToCastAsLink cannot turn into a link come back as Nothing and are
            ' filtered out.
            Dim hyperlinks As List(Of PptHyperlinkWrapper) = PptHyperlinkWrapper.GetSelectedHyperlinks(selection).ToList()

            Return hyperlinks.Select(Function(hyperlink) LorviLinLinkPowerPointText.TryToCastAsLink(hyperlink)) _
                .Where(Function(link) link IsNot Nothing)
        End Function

        ''' <summary>
        ''' Each shape is expanded through InnerShapes, then each inner shape goes through the
        ''' factory, with Nothing results dropped.
        ''' </summary>
        Private Shared Function GetShapeAndTableLinks(shapes As List(Of Shape)) As IEnumerable(Of LorviLinLinkBaseShape)
            Return shapes.SelectMany(
                Function(s) s.InnerShapes()).Select(AddressOf LorviLinPowerPointShapeOrTableLinkFactory.CreateFrom) _
                .Where(Function(link) link IsNot Nothing)
        End Function

        ''' <summary>
        ''' Updates linked objects
        ''' </summary>
        ''' <param name="documentWindow"></param> 
        ''' <remarks></remarks>
        Public Sub UpdateSelectionAndDisplayResult(documentWindow As DocumentWindow)
            ' UpdateSelection throws ErrorMessageException when the selection holds no links, so
            ' nothing below runs in that case.
            Dim updatedImports As Dictionary(Of LorviLinLinkBase, UpdateResultDetail) = UpdateSelection()

            Dim excelLinkManagerAlreadyOpened = ExcelLinkManagerPaneHostForm.PaneAlreadyOpened(documentWindow)
            'Errors => error popup
            If updatedImports.Any(Function(import) import.Value.Result <> UpdateResult.Ok) Then
                ' Any non-Ok result sends the whole dictionary here; the success toaster appears
                ' only when every result is Ok and the pane is not already open.
                TreatFailure(updatedImports, excelLinkManagerAlreadyOpened)
            ElseIf excelLinkManagerAlreadyOpened = False Then
                ShowSuccessMessage()
            End If
        End Sub

        Private Function UpdateSelection(Optional handler As NotifyCollectionChangedEventHandler = Nothing) _
            As Dictionary(Of LorviLinLinkBase, UpdateResultDetail)
            ' The list is built once so that the pairing loop below indexes the same links in the
            ' same order.
            Dim links As List(Of LorviLinLinkBase) = GetSelectedLinks().ToList()

            If links.Count = 0 Then Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.NoFieldOrShapeSelected)
            Dim importResults As New ObservableCollection(Of UpdateResultDetail)()

            If handler IsNot Nothing Then
                ' The optional handler lets a caller watch results as they are added;
                ' UpdateSelectionAndDisplayResult passes none.
                AddHandler importResults.CollectionChanged, handler
            End If
            Dim excelObjects As List(Of Microsoft.Office.Interop.Excel.Application) = ExcelAppFinder.GetExcelObjects()
            ' The loop below pairs the i-th result with the i-th link, so results must be added in
            ' link order.
            LorviLinLinkBase.UpdateHideCommentsAndDeactivate(excelObjects, links, importResults, False, False, Nothing)

            Dim result As New Dictionary(Of LorviLinLinkBase, UpdateResultDetail)()

            ' For example, with three links, links(0) maps to importResults(0), and so on; a
            ' repeated link key makes Add throw.
            For i As Integer = 0 To importResults.Count - 1
                result.Add(links(i), importResults(i))
            Next
            ' The dictionary keeps its own references, so clearing the working list and collection
            ' leaves the result intact.
            links.Clear()
            importResults.Clear()
            Return result
        End Function

        ''' <summary>
        ''' Serves as the confirmation callback for SourceFileOpener and returns True only when the
        ''' user clicks OK.
        ''' </summary>
        Private Shared Function HasUserConfirmed() As Boolean
            Return UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.OpenPreviousExcelSource,
                                         MsgBoxStyle.OkCancel, Messages.Instance.ExcelWordPptLink.OpenLastSource) =
                   MsgBoxResult.Ok
        End Function

        Private Sub TreatFailure(updatedImports As Dictionary(Of LorviLinLinkBase, UpdateResultDetail),
                                 excelLinkManagerAlreadyOpened As Boolean)
            ' First() needs a non-empty dictionary; the caller reaches here only after Any found a
            ' failing entry.
            Dim firstImport As KeyValuePair(Of LorviLinLinkBase, UpdateResultDetail) = updatedImports.First()
            ' Reopening the source is offered only when there is a single link and its result is
            ' NoSource.
            If updatedImports.Count = 1 AndAlso firstImport.Value.Result = UpdateResult.NoSource Then
                Dim sourceFileOpener As New SourceFileOpener(True, AddressOf HasUserConfirmed, True, False)

                sourceFileOpener.Open(firstImport.Key)
            End If
            ' Whether or not a source was reopened, the results are shown unless the link manager
            ' pane is already open for that window.
            If excelLinkManagerAlreadyOpened = False Then
                OpenUpdateAllOrExcelLinkManager(updatedImports)
            End If
        End Sub

        Private Sub OpenUpdateAllOrExcelLinkManager(updatedImports As Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
            Dim openExcelLinkManagerCommand As OpenExcelLinkManagerCommand = NinjectHelpers.NinjectKernel.Get(Of OpenExcelLinkManagerCommand)()
            ' With the link manager feature on, each result becomes a LinkInformation and the
            ' manager opens on its issue view; otherwise the update-all window gets the raw
            ' dictionary and this wrapper.
            If FeatureManager.UseExcelLinkManager Then
                Dim linkInformations As List(Of LinkInformation) = updatedImports.Values.Select(
                    Function(resultDetail)
                        Return New LinkInformation(resultDetail.OldLinkId, resultDetail.UpdatedLink, resultDetail.PotentialSourcesInfo, resultDetail.Result, resultDetail.SourceAvailability.Type)
                    End Function).ToList()
                openExcelLinkManagerCommand.ExecuteWithoutEngine(
                   Function(excelLinkManagerBuilder) excelLinkManagerBuilder.WithExistingUpdates(linkInformations).WithIssueViewActive())
            Else
                UpdateAllManager.OpenWindow(Me, updatedImports, New ExcelLinkManagerService.PowerPointExcelLinkManagerService(openExcelLinkManagerCommand))
            End If
        End Sub

        Public Shared Sub ShowSuccessMessage()
            If Config.LocalSettings.UserSettings.Instance.HideXlsPptLinkUpdateSuccessMsg = True Then
                Return
            End If

            Dim toasterDisplayer As IToasterDisplayer = NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)()
            Dim title As String = ""
            Dim body As String = Messages.UpdateSuccessWindow.UpdateSuccessBodyText
            Dim doNotDisplayText As String = Messages.UpdateSuccessWindow.DoNotDisplayCheckBox
            ' The checkbox callback writes back to the setting tested above, so ticking it
            ' suppresses later success toasters.
            Dim action As Action(Of Boolean) = Sub(isChecked) Config.LocalSettings.UserSettings.Instance.HideXlsPptLinkUpdateSuccessMsg =
                                                                          isChecked
            Dim successViewModel As New ToasterWithCheckBoxViewModel(title, body, doNotDisplayText, action)
            toasterDisplayer.Display(successViewModel, Nothing)
        End Sub
    End Class
End Namespace
