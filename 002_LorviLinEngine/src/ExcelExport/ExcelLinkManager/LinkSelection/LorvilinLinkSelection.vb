' Turns PowerPoint selections into LinkSelectionInformation snapshots and raises Changed for
' subscribers such as the link tree items. UpdateSelection ignores selections made in other
' presentations. It collects links from the selected shapes or tables and, when at most one is
' found, from hyperlinked text runs. It raises Changed only when the new or the previous snapshot
' has a single link, keeping the previous snapshot between calls for that comparison.
Imports Microsoft.Office.Interop

Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ExcelExport.LorviLinLink
Imports LorviLin.Engine.ImportExcel.HideTextExports
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerBiV2.Helpers
Imports LorviLin.Engine.Tools.Extensions
Namespace ExcelExport.ExcelLinkManager.LinkSelection
    Partial Public Class LorvilinLinkSelection
        Implements ILorvilinLinkSelection

        Private ReadOnly _presentation As MsPowerPoint.Presentation
        Private ReadOnly _application As MsPowerPoint.Application

        ''' <summary>
        ''' Starts as the default structure value, with OnlyOneLinkIsSelected False, so the first
        ''' update raises Changed only if it finds a single link.
        ''' </summary>
        Private _oldLinkSelectionInformation As LinkSelectionInformation

        Public Sub New(presentation As MsPowerPoint.Presentation, application As MsPowerPoint.Application)
            _presentation = presentation
            _application = application
        End Sub

        Private Sub UpdateSelection(selection As MsPowerPoint.Selection)
            If _application.ActivePresentation IsNot _presentation Then Return

            Dim linkSelectionInformation As LinkSelectionInformation = GetLinkSelectionInformation(selection)

            ' A change from a single link to anything else must be reported so a highlighted item
            ' can clear itself. Changes between states with no single link are skipped, because no
            ' item could be highlighted before or after.
            If linkSelectionInformation.OnlyOneLinkIsSelected OrElse _oldLinkSelectionInformation.OnlyOneLinkIsSelected Then
                RaiseEvent Changed(linkSelectionInformation)
            End If

            _oldLinkSelectionInformation = linkSelectionInformation
        End Sub

        Private Function GetLinkSelectionInformation(selection As MsPowerPoint.Selection) As LinkSelectionInformation
            ' A selection without shapes, for example an insertion point with no shape range,
            ' yields no link.
            If Not selection.HasShapeRange() Then Return New LinkSelectionInformation(False, Nothing, Nothing)

            ' Shapes that are not links make the factory return Nothing and are filtered out.
            Dim LorviLinShapeLinks As List(Of LorviLinLinkBase) = selection _
                .SaferSelectedShapes() _
                .Select(Function(shape) LorviLinPowerPointShapeOrTableLinkFactory.CreateFrom(shape)) _
                .Where(Function(link) link IsNot Nothing) _
                .Cast(Of LorviLinLinkBase)() _
                .ToList()

            ' Text links matter only while the count could still be exactly one. Because the text
            ' links are a lazy query, exiting once the count passes 1 leaves the remaining runs
            ' unevaluated, e.g. one shape link plus the first text link gives 2 and stops.
            If LorviLinShapeLinks.Count <= 1 Then
                Dim lorviLinTextLinks = ExtractTextLinkFromSelection(selection)
                For Each lorviLinTextLink In lorviLinTextLinks
                    LorviLinShapeLinks.Add(lorviLinTextLink)
                    If LorviLinShapeLinks.Count > 1 Then Exit For
                Next
            End If

            ' Nothing when no link was found or the first link has no exported data.
            Dim linkId = LorviLinShapeLinks.FirstOrDefault()?.ExportedData?.ID
            Dim onlyOneLinkIsSelected = LorviLinShapeLinks.Count = 1
            ' The slide recorded is the active slide, which item highlighting compares against
            ' each link's own slide.
            Return New LinkSelectionInformation(onlyOneLinkIsSelected, linkId, _application.GetActiveSlide())
        End Function

        Private Function ExtractTextLinkFromSelection(selection As MsPowerPoint.Selection) As IEnumerable(Of LorviLinLinkBase)
            ' Only text selections can contain text links; any other selection type gives an empty
            ' list.
            Select Case selection.Type
                Case MsPowerPoint.PpSelectionType.ppSelectionText

                    Dim presentationWrapper As New PresentationWrapper(_presentation)

                    Dim textRange = selection.TryGetTextRange()
                    Dim runs = textRange.RunList()
                    ' Deferred query: each run's hyperlink is examined only when the caller
                    ' enumerates it.
                    Dim links = runs.Select(
                        Function(run) GetLorviLinLink(presentationWrapper, run.Hyperlink()) _
                    ).Where(Function(run) run IsNot Nothing)

                    Return links
                Case Else
                    Return New List(Of LorviLinLinkBase)
            End Select
        End Function

        Private Shared Function GetLorviLinLink(presentationWrapper As PresentationWrapper,
                                               hyperlink As MsPowerPoint.Hyperlink
                                               ) As LorviLinLinkPowerPointText
            ' Runs without a hyperlink produce Nothing, which the Where filter drops.
            If hyperlink Is Nothing Then Return Nothing
            Dim actionSetting As MsPowerPoint.ActionSetting = hyperlink.Parent()
            Dim textRange As MsPowerPoint.TextRange = TryCast(actionSetting.Parent, MsPowerPoint.TextRange)
            ' The hyperlink's ActionSetting parent must belong to a text range; a range that is
            ' only a paragraph break is not treated as a link.
            If textRange Is Nothing OrElse textRange.Text = vbCr Then Return Nothing

            ' The link identity is built from the hyperlink's screen tip, the presentation and the
            ' text range it sits in.
            Dim pptHyperlinkWrapper As New PptHyperlinkWrapper(hyperlink, New PptHyperlinkWrapper.HyperlinkID(hyperlink.ScreenTip, presentationWrapper, textRange))
            Dim textLink = LorviLinLinkPowerPointText.TryToCastAsLink(pptHyperlinkWrapper)

            Return textLink
        End Function

        ''' <summary>
        ''' Stores Changed handlers as a set, so an equal delegate added twice is kept once.
        ''' </summary>
        Private ReadOnly _eventHandlers As New HashSet(Of ILorvilinLinkSelection.ChangedEventHandler)
    End Class
End Namespace
