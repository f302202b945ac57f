' Turns the current PowerPoint selection, or a whole presentation, into the list of shapes that
' may be published to the library. Selected shapes or text pass only the compatibility filter.
' Selected slides and whole presentations also skip agenda and divider slides, and drop shapes
' judged irrelevant: headers, footers, table-of-contents shapes, hidden shapes and title
' placeholders. When the selection path finds nothing, it raises a user-facing exception instead
' of returning an empty list.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Publish.ShapePublisher.PowerPoint
    Public Class PowerPointSelectionParser

        Public Shared Function GetRelevantAndCompatibleShapesInSelectionOrThrow() As List(Of MsPowerPoint.Shape)
            Dim presentationWindow As DocumentWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim selection As Selection = presentationWindow.Selection


            ' The selection type decides how strict the filter is. Picked shapes keep every
            ' compatible shape, even hidden ones or titles, while picked slides are also checked
            ' for relevance.
            Select Case selection.Type
                Case PpSelectionType.ppSelectionShapes, PpSelectionType.ppSelectionText
                    '' If text is selected, we search for the shape anyway in the following function
                    Dim compatibleShapes As List(Of MsPowerPoint.Shape) = PowerPointSelectionParser.ExtractCompatibleShapes(selection.ShapeRange)
                    ' Each branch throws its own message when nothing survives, so callers of this
                    ' method never receive an empty list.
                    If compatibleShapes.Count = 0 Then
                        Throw New ImpossibleActionMessageException(Messages.LibraryV2.Publish.NoCompatibleShapeSelected)
                    End If
                    Return compatibleShapes
                Case PpSelectionType.ppSelectionSlides
                    Dim slides As IList(Of Slide) = selection.SaferSlides
                    Dim foundShapes As List(Of MsPowerPoint.Shape) = PowerPointSelectionParser.ExtractRelevantAndCompatibleShapes(slides.ToList)
                    If foundShapes.Count = 0 Then
                        Throw New ImpossibleActionMessageException(Messages.LibraryV2.Publish.NoPublishableShapes)
                    End If
                    Return foundShapes
                ' Any other selection type, such as nothing selected, ends here with an exception.
                Case Else
                    Throw New ImpossibleActionMessageException(Messages.PowerPoint.ShapeMustBeSelected)
            End Select
        End Function

        ''' <summary>
        ''' Keeps the range's order and applies only IsCompatibleWithLibrary; relevance is
        ''' deliberately not checked for shapes the user picked directly.
        ''' </summary>
        Private Shared Function ExtractCompatibleShapes(shapeRange As ShapeRange) As List(Of MsPowerPoint.Shape)
            Dim foundPptShapes = New List(Of MsPowerPoint.Shape)
            For Each pptShape In shapeRange.ToList
                If IsCompatibleWithLibrary(pptShape) Then
                    foundPptShapes.Add(pptShape)
                End If
            Next
            Return foundPptShapes
        End Function

        ''' <summary>
        ''' Extract relevant and compatible shapes from the presentation
        ''' </summary>
        Public Shared Function GetAllShapes(presentation As Presentation) As List(Of MsPowerPoint.Shape)
            Return ExtractRelevantAndCompatibleShapes(presentation.SlideList)
        End Function

        Private Shared Function ExtractRelevantAndCompatibleShapes(slides As List(Of Slide)) As List(Of MsPowerPoint.Shape)
            ' Agenda, section and subsection divider slides are dropped before any of their shapes
            ' are examined. Shapes of the remaining slides are flattened in slide order.
            Return slides.Where(Function(slide) Not slide.IsAgendaSlideOrSectionOrSubsectionDivider()) _
                .SelectMany(Function(slide) PowerPointSelectionParser.ExtractRelevantAndCompatibleShapes(slide)) _
                .ToList()
        End Function

        Public Shared Function ExtractRelevantAndCompatibleShapes(slide As Slide) As IEnumerable(Of MsPowerPoint.Shape)
            ' Where is deferred, so both filters run only when the caller enumerates the result.
            Return slide.ShapeList.
                Where(Function(shape) IsCompatibleWithLibrary(shape) AndAlso IsRelevant(shape))
        End Function

        Private Shared Function IsCompatibleWithLibrary(shape As MsPowerPoint.Shape) As Boolean
            ' A shape is rejected as soon as any one of the five checks holds, because OrElse
            ' stops at the first true check.
            Return Not (ToolsPpt.IsUnpublishablePlaceholder(shape) OrElse
                        ToolsPpt.ShapeIsEmbeddedOleObject(shape) OrElse
                        ToolsPpt.ShapeContainsOleLink(shape) OrElse
                        ToolsPpt.IsShapeSizeZeroAndNotConnector(shape) OrElse
                        ToolsPpt.IsShapeGroupWithTable(shape))
        End Function

        Private Shared Function IsRelevant(shape As MsPowerPoint.Shape) As Boolean
            ' Relevance is applied only when whole slides or a presentation are scanned, never to
            ' shapes picked one by one.
            Return Not (shape.IsFooterOrHeader OrElse
                        ShapeDAL.IsTocShape(shape) OrElse
                        shape.Visible = Microsoft.Office.Core.MsoTriState.msoFalse OrElse
                        ToolsPpt.IsTitlePlaceholder(shape))
        End Function
    End Class
End Namespace
