' Wraps a PowerPoint shape so that export code can identify it, select it, jump to it, release it
' and turn it into a link. The ID is built once, at construction, from three parts: the shape's
' Id, its slide's SlideID and the FullName of the containing presentation. Because the
' presentation is part of the ID, the same shape Id in two presentations gets two different IDs.
' Goto and BuildID both cast the shape's Parent to Slide, so the shape must sit on a slide.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExportedData
    Public Class ExportedShape
        Implements IExportedData, IExportedShape
        Public ReadOnly Property Shape As Shape

        Sub New(exportedShape As Shape)
            _Shape = exportedShape
            _ID = BuildID(Shape)
            _Name = exportedShape.Name
        End Sub

        Public ReadOnly Property ID As String Implements IExportedData.ID

        ''' <summary>
        ''' Releases the COM reference held in Shape. Any member that touches Shape afterwards may
        ''' fail on a released COM object.
        ''' </summary>
        Sub Release() Implements IExportedData.Release
            If (Shape IsNot Nothing) Then
                Marshal.ReleaseComObject(Shape)
            End If
        End Sub

        Function ToLorviLinLink() As ImportExcel.LorviLinLink.ILorviLinLink Implements IExportedData.ToLorviLinLink
            Return LorviLinLink.LorviLinPowerPointShapeOrTableLinkFactory.CreateFrom(Shape)
        End Function

        Public ReadOnly Property Name As String Implements IExportedShape.Name

        Public Sub [Select]() Implements IExportedShape.Select
            Shape.Select(MsoTriState.msoTrue)
        End Sub

        Sub [Goto]() Implements IExportedShape.Goto
            Dim application As Application = Shape.Application
            Dim window As DocumentWindow = application.ActiveWindow
            Dim view As View = window.View
            Dim currentSlide = CType(Shape.Parent, Slide)
            view.GotoSlide(currentSlide.SlideIndex)
            [Select]()
        End Sub

        Private Shared Function BuildID(shape As Shape) As String
            Dim slide = CType(shape.Parent, Slide)
            Dim presentation = slide.TryGetParentPresentation()
            ' For a shape with Id 5 on a slide with SlideID 256 in a file whose FullName is
            ' D:\a.pptx, this returns 5_256_D:\a.pptx.
            Return shape.Id & "_" & slide.SlideID & "_" & presentation.FullName
        End Function
    End Class
End Namespace
