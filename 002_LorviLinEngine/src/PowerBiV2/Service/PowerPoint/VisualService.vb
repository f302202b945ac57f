' Serves Power BI visuals placed in a PowerPoint presentation. Shapes are gathered lazily from
' every slide, wrapped as PowerPointShape with their slide index, and then filtered by the base
' class's visual and visibility checks. Selecting a visual turns a JSON shape description into a
' PowerPointShapeInfo, moves the window to that slide and selects the matching shape. Updating a
' visual hands the bitmap to the shape service and writes the tag, as JSON, onto the shape it
' returns.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports LorviLin.Common.Serialization
Imports System.Drawing
Imports Newtonsoft.Json
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBiV2.Service.PowerPoint
    Public Class VisualService
        Inherits VisualServiceCommon

#Region "Variables"

        ''' <summary>
        ''' The window drives navigation and selection. The presentation is read from it once in the
        ''' constructor and used to list slides.
        ''' </summary>
        Private ReadOnly _activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow
        Private ReadOnly _shapeService As IShapeService
        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

#End Region

#Region "Constructor"

        Public Sub New(ByVal activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow, powerBiTagParser As IPowerBiTagParser, shapeService As IShapeService)
            MyBase.New(powerBiTagParser)
            _activeWindow = activeWindow
            _shapeService = shapeService
            _presentation = activeWindow.Presentation
        End Sub

#End Region

#Region "Private methods"

        Private Overloads Sub SelectVisual(shapeInfo As ShapeInfo)
            Dim powerPointShapeInfo = DirectCast(shapeInfo, PowerPointShapeInfo)

            ' The slide is looked up by its stable slide ID, so this still works after slides are
            ' reordered. Its current index is then used for GotoSlide.
            Dim slide = _activeWindow.Presentation.Slides.FindBySlideID(powerPointShapeInfo.SlideId)
            _activeWindow.View.GotoSlide(slide.SlideIndex)
            Dim slideShapes = GetSlideShapes(slide)
            ' First throws InvalidOperationException when no shape on the slide matches the
            ' description.
            slideShapes.First(Function(shape) shape.SameShapeAs(shapeInfo)).Select()
        End Sub

#End Region

#Region "Public methods"

        Public Overrides Sub SelectVisual(shapeInfo As String)
            Dim powerPointShapeInfo = JsonConvert.DeserializeObject(Of PowerPointShapeInfo)(shapeInfo)
            SelectVisual(powerPointShapeInfo)
        End Sub

        Protected Overrides Function GetPowerBiShapes() As IEnumerable(Of IShape)
            ' Nothing touches the presentation until the result is enumerated. Each enumeration
            ' walks all slides and shapes again.
            Return GetPresentationSlides().SelectMany(AddressOf GetSlideShapes).Where(AddressOf IsPowerBiVisual).Where(AddressOf IsVisible)
        End Function

        Public Overrides Function UpdateVisual(shapeInfo As ShapeInfo, bitmap As Bitmap, tag As PowerBiTag) As PowerBiTagWithShapeInfos
            ' The shape info must be a PowerPointShapeInfo, or the DirectCast throws.
            Dim powerPointShapeInfo = DirectCast(shapeInfo, PowerPointShapeInfo)

            'Even if not rendered & saved, shapes changed after loading a report page remain. Should be fixed in ShapeService.
            Dim createdShape = _shapeService.ReplaceBitmap(powerPointShapeInfo, bitmap)

            'Replace the powerBiTag with updated filtering data
            Dim tagAsJson = JavaScriptSerializer.SerializeToJavaScriptJson(tag)
            ' Writes the serialized tag onto the shape returned by ReplaceBitmap, so the link data
            ' follows the new picture.
            createdShape("LORVILIN_POWERBI_LINK") = tagAsJson
            Return CombineTagAndShapeInfo(tag, createdShape, True)
        End Function

        Private Function GetPresentationSlides() As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Slide)
            Return _presentation.Slides.Cast(Of Microsoft.Office.Interop.PowerPoint.Slide)()
        End Function

        Private Shared Function GetSlideShapes(slide As Microsoft.Office.Interop.PowerPoint.Slide) As IEnumerable(Of IShape)
            ' Each wrapper keeps the index of the slide it came from.
            Return slide.ShapeList().Select(Function(sh) New PowerPointShape(sh, slide.SlideIndex))
        End Function

#End Region

    End Class
End Namespace
