Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Slide"/>.
    ''' </summary>
    Public Module PptSlideExtensions

        <Extension>
        Public Function ShapeList(slide As Slide) As List(Of Shape)
            Return slide.Shapes.Cast(Of Shape)().ToList()
        End Function

        <Extension>
        Public Function PlaceholderList(slide As Slide) As List(Of Shape)
            Return slide.Shapes.Placeholders.Cast(Of Shape)().ToList()
        End Function

        ''' <summary>
        ''' The presentation of the slide, or Nothing when the slide is gone.
        ''' </summary>
        <Extension>
        Public Function TryGetParentPresentation(slide As Slide) As Presentation
            Try
                Return TryCast(slide.Parent, Presentation)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' False once the slide has been deleted: reading it then fails.
        ''' </summary>
        <Extension>
        Public Function StillExists(slide As Slide) As Boolean
            Try
                Return slide.SlideID <> 0
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the title, adding the title placeholder when the slide has none.
        ''' </summary>
        <Extension>
        Public Sub SetTitle(slide As Slide, title As String, alignment As PpParagraphAlignment)
            Dim titleShape = If(slide.Shapes.HasTitle = MsoTriState.msoTrue, slide.Shapes.Title, slide.Shapes.AddTitle())
            titleShape.TextFrame.TextRange.Text = title
            titleShape.TextFrame.TextRange.ParagraphFormat.Alignment = alignment
        End Sub

    End Module
End Namespace
