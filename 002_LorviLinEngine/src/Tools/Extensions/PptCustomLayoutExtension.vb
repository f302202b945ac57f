Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop
Imports LorviLin.Common

Namespace Tools.Extensions

    ''' <summary>
    ''' Extensions of PowerPoint <see cref="PowerPoint.CustomLayout"/> object
    ''' </summary>
    <HideModuleName>
    Public Module PptCustomLayoutExtension

        ''' <summary>
        ''' Gets the full name : "Design Name || Layout Name"
        ''' </summary>
        ''' <param name="layout">The Layout</param>
        ''' <returns>The full name</returns>
        <Extension>
        Public Function FullName(layout As MsPowerPoint.CustomLayout) As String
            With layout.Design
                ' For example, design "Corporate" and layout "Title Only" give "Corporate || Title
                ' Only".
                Return $"{ .Name } || { CType(layout, MsPowerPoint.CustomLayout).Name }"
            End With
        End Function

        ''' <summary>
        ''' Retrieves the Shapes of the layout
        ''' </summary>
        ''' <param name="layout">The Layout</param>
        ''' <returns>The list of Shapes</returns>
        <Extension>
        Public Function ShapesList(layout As MsPowerPoint.CustomLayout) As List(Of MsPowerPoint.Shape)
            With CType(layout, MsPowerPoint.CustomLayout)
                ' Shapes come back in the order of the layout's Shapes collection.
                Return .Shapes.ToList()
            End With
        End Function

        ''' <summary>
        ''' Retrieves the Placeholders of the layout
        ''' </summary>
        ''' <param name="layout">The Layout</param>
        ''' <returns>The list of placeholders</returns>
        <Extension>
        Public Function PlaceholdersList(layout As MsPowerPoint.CustomLayout) As List(Of MsPowerPoint.Shape)
            With CType(layout, MsPowerPoint.CustomLayout)
                With .Shapes
                    With .Placeholders
                        ' Only placeholder shapes are listed, in the order of the Placeholders
                        ' collection.
                        Return .ToList()
                    End With
                End With
            End With
        End Function


        ''' <summary>
        ''' Gets the non placeholder shapes.
        ''' </summary>
        ''' <param name="layout">The Layout</param>
        ''' <returns></returns>
        <Extension>
        Public Function GetNonPlaceholderShapes(layout As MsPowerPoint.CustomLayout) As List(Of MsPowerPoint.Shape)
            ' Placeholder status is judged against this layout, which is passed along to
            ' IsPlaceholder.
            Return layout.ShapesList().Where(Function(s) Not s.IsPlaceholder(layout)).ToList()
        End Function


        ''' <summary>
        ''' Gets the slide number placeholder or nothing.
        ''' </summary>
        ''' <param name="layout">The layout.</param>
        ''' <returns></returns>
        <Extension>
        Public Function GetSlideNumberPlaceholderOrNothing(layout As MsPowerPoint.CustomLayout) As MsPowerPoint.Shape
            ' This is the first slide-number placeholder in shape order, or Nothing when the
            ' layout has none.
            Return layout.ShapesList.FirstOrDefault(Function(shape) shape.IsPlaceholderOfType({MsPowerPoint.PpPlaceholderType.ppPlaceholderSlideNumber}))
        End Function

    End Module

End Namespace
