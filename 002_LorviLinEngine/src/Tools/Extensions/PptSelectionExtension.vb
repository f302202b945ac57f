' Wraps reads from a PowerPoint Selection that throw when the selection lacks the requested part,
' such as ShapeRange on a slide-only selection. Each Safer or Try reader turns the failure into a
' fallback value: the Range readers return Nothing, the List readers return an empty list,
' TryGetIndex returns -1 and TryGetTypeOrNothing returns Nothing. The Has and Is queries are built
' on these readers. SaferShapesOrShapesInSlides first collects inner shapes of the selected shapes
' and falls back to the shapes on the selected slides.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module PptSelectionExtension

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function SaferSlideRange(selection As Selection) As SlideRange
            Try
                Return selection.SlideRange

            Catch
                Return Nothing
            End Try
        End Function

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function SaferSlides(selection As Selection) As IList(Of Slide)
            Try
                Return selection.SlideRange.ToList()

            Catch
                Return New List(Of Slide)
            End Try
        End Function



        <System.Runtime.CompilerServices.Extension> _
         Public Function HasSlides(selection As Selection) As Boolean
            Dim slideRange = SaferSlideRange(selection)
            ' A slide range that exists but holds zero slides still counts as having no slides.
            Return slideRange IsNot Nothing AndAlso slideRange.Count > 0
        End Function

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function SaferShapeRange(selection As Selection) As ShapeRange
            Try
                Return selection.ShapeRange

            Catch
                Return Nothing
            End Try
        End Function

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function SaferShapes(selection As Selection) As IList(Of Shape)
            Try
                Return selection.ShapeRange.ToList()

            Catch
                Return New List(Of Shape)
            End Try
        End Function

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function SaferSelectedShapes(selection As Selection) As List(Of Shape)
            Try
                ' An empty or unreadable shape selection returns early, before HasChildShapeRange
                ' is consulted.
                If Not SaferShapes(selection).Any() Then
                    Return New List(Of Shape)
                End If

                ' When shapes inside a group are selected, the child range is returned instead of
                ' the top-level group shapes.
                Return (If(selection.HasChildShapeRange, selection.ChildShapeRange, selection.ShapeRange)).ToList()

            Catch
                Return New List(Of Shape)
            End Try
        End Function

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function TryGetTextRange(selection As Selection) As TextRange
            Try
                Return selection.TextRange
            Catch
                Return Nothing
            End Try
        End Function


        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Private Function SaferInnerShapesInSlides(selection As Selection) As IList(Of Shape)
            Try
                ' Each selected slide is expanded into its shapes, and each shape into its inner
                ' shapes, giving one flat list across all selected slides.
                Return selection.SaferSlides().SelectMany(Function(s) s.ShapeList()).SelectMany(Function(s) s.InnerShapes()).ToList()
            Catch
                Return New List(Of Shape)
            End Try
        End Function


        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Private Function SaferInnerShapes(selection As Selection) As IList(Of Shape)
            Try
                Return selection.SaferShapes().SelectMany(Function(s) s.InnerShapes()).ToList()
            Catch
                Return New List(Of Shape)
            End Try
        End Function

        <DebuggerNonUserCode>
        <System.Runtime.CompilerServices.Extension>
        Public Function SaferShapesOrShapesInSlides(selection As Selection) As IList(Of Shape)
            Dim innerShapes = selection.SaferInnerShapes()
            ' Shapes picked directly take priority; the slides' shapes are used only when that
            ' list is empty.
            If innerShapes.Any() Then
                Return innerShapes
            End If

            Return selection.SaferInnerShapesInSlides()
        End Function

        <System.Runtime.CompilerServices.Extension> _
        Public Function HasShapes(selection As Selection) As Boolean
            ' ShapeRange is read a second time here, after HasShapeRange has confirmed that it can
            ' be read.
            Return HasShapeRange(selection) AndAlso selection.ShapeRange.Count > 0
        End Function

        <System.Runtime.CompilerServices.Extension> _
        Public Function HasShapeRange(selection As Selection) As Boolean
            Return selection.SaferShapeRange() IsNot Nothing
        End Function

        <DebuggerNonUserCode> _
        <System.Runtime.CompilerServices.Extension> _
        Public Function TryGetIndex(selection As Selection) As Integer
            Try
                Return selection.TextRange.Start
            Catch ex As Exception
                ' -1 marks a selection without a readable text range, such as slides or whole
                ' shapes.
                Return -1
            End Try
        End Function

        <System.Runtime.CompilerServices.Extension> _
        Public Function IsEmpty(selection As Selection) As Boolean
            ' A Nothing selection counts as empty, and the OrElse keeps Type from being read on
            ' it.
            Return selection Is Nothing OrElse selection.Type = PpSelectionType.ppSelectionNone
        End Function

        <System.Runtime.CompilerServices.Extension> _
        Public Function TryGetTypeOrNothing(selection As Selection) As PpSelectionType?
            Try
                Return selection.Type
            Catch
                ' Nothing here means the type could not be read, which is different from
                ' ppSelectionNone.
                Return Nothing
            End Try
        End Function

        <System.Runtime.CompilerServices.Extension> _
        Public Function IsInChart(selection As Selection) As Boolean
            Dim shapes = selection.SaferShapes()
            If shapes.Count > 0 Then
                ' Only top-level selected shapes are checked, so a chart nested inside a selected
                ' group is not found.
                Return shapes.Any(Function(s) s.HasChart = MsoTriState.msoTrue)
            Else
                Return False
            End If
        End Function

        <System.Runtime.CompilerServices.Extension> _
        Public Function IsInTable(selection As Selection) As Boolean
            ' Only the top-level selected shapes from SaferShapes are checked with IsTable, as in
            ' IsInChart.
            Return selection.SaferShapes().Any(AddressOf PptShapeExtensions.IsTable)
        End Function
        
    End Module
End Namespace
