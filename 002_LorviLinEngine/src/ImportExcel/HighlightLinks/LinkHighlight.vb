Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Namespace ImportExcel.HighlightLinks
    ''' <summary>
    ''' The frames drawn over exported ranges and charts to show the user which of them are
    ''' linked; they are told apart from the user's shapes by their name.
    ''' </summary>
    Public Module LinkHighlight
        Friend Const HighlightShapeName As String = "LorviLinLinkHighlight"
        ''' <summary>The frame's colour (OLE: orange).</summary>
        Private Const HighlightColor As Integer = &H1E90FF
        Private Const HighlightWeight As Single = 2.5

        ''' <summary>Draws a frame, without fill, over the given area; pictures are left as they are.</summary>
        Public Function DrawHighlight(shapes As Shapes, pictures As Pictures, left As Single, top As Single, width As Single, height As Single) As Shape
            Dim frame = shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, left, top, width, height)
            frame.Name = HighlightShapeName
            frame.Fill.Visible = MsoTriState.msoFalse
            frame.Line.ForeColor.RGB = HighlightColor
            frame.Line.Weight = HighlightWeight
            frame.Placement = XlPlacement.xlMoveAndSize
            Return frame
        End Function

        ''' <summary>Deletes the frames among the shapes; False when one could not be deleted.</summary>
        Public Function DeleteHighlights(shapes As IEnumerable(Of Shape)) As Boolean
            Dim isSuccess = True
            For Each frame In shapes.Where(Function(s) s.Name = HighlightShapeName).ToList()
                Try
                    frame.Delete()
                Catch
                    isSuccess = False
                End Try
            Next
            Return isSuccess
        End Function
    End Module
End Namespace
