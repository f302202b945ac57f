' Collects the dynamic parts found in the text of a presentation's shapes by handing each piece of
' text to the injected finder. Shapes come from the slides not listed for ignoring, then from
' every layout and every slide master. Groups are searched member by member and tables cell by
' cell. Results are only concatenated, so a part that occurs in several shapes is returned once
' per occurrence.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.DynamicParts
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Templates.DynamicTemplates.Creator
    Public Class DynamicPartsRetrieverFromShapesText
        Private ReadOnly _presentation As Presentation
        Private ReadOnly _slideIdsToIgnore As IEnumerable(Of Integer)
        Private ReadOnly _dynamicPartsFinder As IDynamicPartsFinder

        Public Sub New(presentation As Presentation, slideIdsToIgnore As IEnumerable(Of Integer), dynamicPartsFinder As IDynamicPartsFinder)
            _presentation = presentation
            _slideIdsToIgnore = slideIdsToIgnore
            _dynamicPartsFinder = dynamicPartsFinder
        End Sub

        ''' <summary>
        ''' Builds a lazy query: slides, layouts and masters are read, and the ignore list is
        ''' consulted, only when the caller enumerates the result, not when this method returns.
        ''' </summary>
        Public Function GetDynamicParts() As IEnumerable(Of String)
            Dim shapesOnSlides = (From slide In _presentation.SlideList Where Not _slideIdsToIgnore.Contains(slide.SlideID) Select slide.ShapeList()).SelectMany(Function(x) x)
            Dim shapesOnLayouts = (From layout In _presentation.LayoutsList(False) Select layout.Shapes.ToList()).SelectMany(Function(x) x)
            Dim shapesOnMasters = (From design In _presentation.DesignsList() Select design.SlideMaster.Shapes.ToList()).SelectMany(Function(x) x)

            Dim allShapes = shapesOnSlides.Concat(shapesOnLayouts).Concat(shapesOnMasters)

            Return (From shape In allShapes Select GetDynamicParts(shape)).SelectMany(Function(x) x)
        End Function

        ''' <summary>
        ''' Group shapes recurse into their items, which may themselves be groups or tables; any
        ''' other shape is treated as a text holder.
        ''' </summary>
        Private Function GetDynamicParts(shape As Shape) As IEnumerable(Of String)
            If shape.IsGroupShape Then
                Dim groupItemList = shape.GroupItems.ToList
                Return (From s In groupItemList Select GetDynamicParts(s)).SelectMany(Function(x) x)
            End If

            If shape.IsTable Then
                Dim table As Table = shape.Table
                Return GetDynamicParts(table)
            End If

            Return GetDynamicParts(shape.Text())
        End Function

        Private Function GetDynamicParts(table As Table) As IEnumerable(Of String)
            Dim results = New List(Of String)
            For Each row As Row In table.Rows
                For Each cell As Cell In row.Cells
                    Dim shape = cell.Shape
                    results.AddRange(GetDynamicParts(shape.Text()))
                Next
            Next
            Return results
        End Function

        Private Function GetDynamicParts(text As String) As IEnumerable(Of String)
            Return _dynamicPartsFinder.GetDynamicParts(text)
        End Function

    End Class
End Namespace
