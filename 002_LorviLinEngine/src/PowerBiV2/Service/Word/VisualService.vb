' Serves Power BI visuals embedded in a Word document, the Word counterpart of the PowerPoint
' service. Shapes are read from the window's document. Listing keeps only visible Power BI
' visuals, but selection searches every shape carrying the link tag. Selecting deserializes a
' WordShapeInfo, finds the matching shape and then does the selection, view changes and scrolling
' through the Word main-thread dispatcher.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Common.Serialization
Imports System.Drawing
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports Newtonsoft.Json
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.Tools.Extensions.Word
Imports Microsoft.Office.Interop

Namespace PowerBiV2.Service.Word
    Public Class VisualService
        Inherits VisualServiceCommon

#Region "Variables"

        Private ReadOnly _shapeService As IShapeService
        Private ReadOnly _window As Microsoft.Office.Interop.Word.Window

#End Region

#Region "Constructor"

        Public Sub New(powerBiTagParser As IPowerBiTagParser, shapeService As IShapeService, window As Microsoft.Office.Interop.Word.Window)
            MyBase.New(powerBiTagParser)
            _shapeService = shapeService
            _window = window
        End Sub

#End Region

#Region "Public Methods"

        Public Overrides Function UpdateVisual(shapeInfo As ShapeInfo, bitmap As Bitmap, tag As PowerBiTag) As PowerBiTagWithShapeInfos
            ' The cast requires a WordShapeInfo whatever the variable name says. The replacement
            ' shape then gets the tag written onto it as JSON.
            Dim powerPointShapeInfo = DirectCast(shapeInfo, WordShapeInfo)

            'Even if not rendered & saved, shapes changed after loading a report page remain. Should be fixed in ShapeService.
            Dim createdShape = _shapeService.ReplaceBitmap(powerPointShapeInfo, bitmap)

            'Replace the powerBiTag with updated filtering data
            Dim tagAsJson = JavaScriptSerializer.SerializeToJavaScriptJson(tag)
            createdShape("LORVILIN_POWERBI_LINK") = tagAsJson
            Return CombineTagAndShapeInfo(tag, createdShape, True)
        End Function

        Private Overloads Sub SelectVisual(shapeInfo As ShapeInfo)
            Dim wordShapeInfo = DirectCast(shapeInfo, WordShapeInfo)
            Dim allPowerBiShapes As IEnumerable(Of WordShape) = GetAllPowerBiShapes()
            ' Matches on shape identity among every tagged shape, with no visibility filter. If
            ' nothing matches, VisualNotDetectedException is raised before any UI work.
            Dim shape As WordShape = allPowerBiShapes.FirstOrDefault(Function(powerBiShape) powerBiShape.SameShapeAs(wordShapeInfo))
            If shape Is Nothing Then
                Throw New VisualNotDetectedException()
            End If

            ' Order matters: select first, then switch to print layout with no split pane, and
            ' scroll the shape into view last so the scrolling applies to the final view.
            Engine.Word.MainThreadDispatcher.Invoke(
                Sub()
                    shape.Select()
                    _window.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
                    _window.View.SplitSpecial = Microsoft.Office.Interop.Word.WdSpecialPane.wdPaneNone
                    shape.ScrollIntoView(_window)
                End Sub)
        End Sub

        Public Overrides Sub SelectVisual(shapeInfo As String)
            Dim wordShapeInfo = JsonConvert.DeserializeObject(Of WordShapeInfo)(shapeInfo)
            SelectVisual(wordShapeInfo)
        End Sub

        Protected Overrides Function GetPowerBiShapes() As IEnumerable(Of IShape)
            Return _window.Document.GetAllShapes().Where(AddressOf IsPowerBiVisual).Where(AddressOf IsVisible)
        End Function

        Private Function GetAllPowerBiShapes() As IEnumerable(Of WordShape)
            ' A shape counts here when its link tag is non-Nothing. Cast throws during enumeration
            ' if any such shape is not a WordShape.
            Return _window.Document.GetAllShapes.Where(Function(shape) shape("LORVILIN_POWERBI_LINK") IsNot Nothing).Cast(Of WordShape)()
        End Function

#End Region

    End Class
End Namespace
