' Collects the link objects found in PowerPoint presentations. For each slide, every shape's inner
' shapes go through the shape-or-table link factory, and the entries that come back as Nothing are
' dropped. The slide's hyperlinks are then read through a PresentationWrapper and kept only when
' they sit on a non-empty text range and cast to a text link. The active-presentation and
' all-presentations entry points both feed this per-slide routine, so results come out grouped by
' presentation, then slide, with a slide's shape links ahead of its hyperlink links.
Imports System.Linq
Imports LorviLin.Common
Imports LorviLin.Engine.ExcelExport.LorviLinLink
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.OfficeObjectsWrappers
    Public Class PowerPointApplicationWrapper
        Implements IOfficeApplicationWrapper

        Private ReadOnly _application As MsPowerPoint.Application

        Public Sub New(application As MsPowerPoint.Application)
            _application = application
        End Sub

#Region "GetAllEXportedDataFromActivePresentation"

        Public Function GetAllExportedDataFromActiveDocument() As List(Of LorviLinLink.LorviLinLinkBase) Implements IOfficeApplicationWrapper.GetAllExportedDataFromActiveDocument
            Dim presentation As MsPowerPoint.Presentation = _application.ActivePresentation
            Return GetExportedDataFromPresentation(presentation)
        End Function

        Public Shared Function GetExportedDataFromPresentation(presentation As MsPowerPoint.Presentation) As List(Of LorviLinLink.LorviLinLinkBase)
            ' Slides are visited in list order, and each slide's links are appended in turn.
            Return presentation.SlideList _
                .SelectMany(Function(slide) GetExportedItemsFromSlide(slide)) _
                .ToList()
        End Function

        Public Shared Function GetExportedItemsFromSlide(slide As MsPowerPoint.Slide) As List(Of LorviLinLink.LorviLinLinkBase)
            Dim resultList As New List(Of LorviLinLink.LorviLinLinkBase)()

            'Shapes
            Dim shape As IEnumerable(Of LorviLinLink.LorviLinLinkBaseShape) =
                slide.ShapeList _
                .SelectMany(Function(s) s.InnerShapes) _
                .Select(Function(innerShape) LorviLinPowerPointShapeOrTableLinkFactory.CreateFrom(innerShape)) _
                .Where(Function(s) s IsNot Nothing)
            resultList.AddRange(shape)

            'Hyperlinks
            Dim presentation = slide.TryGetParentPresentation()
            Dim presentationWrapper As New HideTextExports.PresentationWrapper(presentation)
            ' Hyperlinks are fetched per slide by the slide's index.
            For Each hyperlink As MsPowerPoint.Hyperlink In presentationWrapper.GetHyperlinks(slide.SlideIndex)
                Dim link As LorviLinLink.LorviLinLinkPowerPointText = GetLorviLinLink(presentationWrapper, hyperlink)
                If link IsNot Nothing Then
                    resultList.Add(link)
                End If
            Next

            Return resultList
        End Function


        Private Shared Function GetLorviLinLink(presentationWrapper As HideTextExports.PresentationWrapper, hyperlink As MsPowerPoint.Hyperlink) As LorviLinLink.LorviLinLinkPowerPointText

            'Verify if the given hyperlink should be concerned by LorviLin (avoid issue with imported images)
            If hyperlink Is Nothing Then Return Nothing
            ' A hyperlink is followed to its ActionSetting and then to the parent's TextRange. A
            ' hyperlink whose action is not on a text range, such as one on a picture, gives
            ' Nothing and is skipped.
            Dim action = CType(hyperlink.Parent, MsPowerPoint.ActionSetting)
            Dim shape As MsPowerPoint.TextRange = TryCast(action.Parent, MsPowerPoint.TextRange)
            ' A text range holding only a carriage return is treated as empty and skipped.
            If shape Is Nothing OrElse shape.Text = vbCr Then Return Nothing

            'Try to cast the shape as linkPowerPoint
            Dim hyperlinkWrapper As New PptHyperlinkWrapper(hyperlink, New PptHyperlinkWrapper.HyperlinkID(hyperlink.ScreenTip, presentationWrapper, shape))
            Return LorviLinLink.LorviLinLinkPowerPointText.TryToCastAsLink(hyperlinkWrapper)
        End Function
#End Region
        Public Function GetAllExportedDataFromAllOpenedDocuments() As List(Of LorviLinLink.LorviLinLinkBase) Implements IOfficeApplicationWrapper.GetAllExportedDataFromAllOpenedDocuments
            Dim resultList As New List(Of LorviLinLink.LorviLinLinkBase)()
            ' Only the presentations that PresentationsWithWindow returns are scanned.
            For Each presentation As MsPowerPoint.Presentation In _application.PresentationsWithWindow(False)
                resultList.AddRange(GetExportedDataFromPresentation(presentation))
            Next
            Return resultList
        End Function

    End Class
End Namespace
