Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Shape"/>: its kind, its edges and its text.
    ''' </summary>
    Public Module PptShapeExtensions

        <Extension>
        Public Function IsTable(shape As Shape) As Boolean
            Return shape.HasTable = MsoTriState.msoTrue
        End Function

        <Extension>
        Public Function IsGroupShape(shape As Shape) As Boolean
            Return shape.Type = MsoShapeType.msoGroup
        End Function

        ''' <summary>
        ''' True for a shape inside a group.
        ''' </summary>
        <Extension>
        Public Function IsPartOfGroup(shape As Shape) As Boolean
            Return shape.Child = MsoTriState.msoTrue
        End Function

        <Extension>
        Public Function IsPlaceholder(shape As Shape) As Boolean
            Return shape.Type = MsoShapeType.msoPlaceholder
        End Function

        <Extension>
        Public Function Right(shape As Shape) As Single
            Return shape.Left + shape.Width
        End Function

        <Extension>
        Public Function Bottom(shape As Shape) As Single
            Return shape.Top + shape.Height
        End Function

        <Extension>
        Public Function HorizontalCenter(shape As Shape) As Single
            Return shape.Left + shape.Width / 2
        End Function

        <Extension>
        Public Function VerticalMiddle(shape As Shape) As Single
            Return shape.Top + shape.Height / 2
        End Function

        ''' <summary>
        ''' The shape's text, or an empty string for a shape without a text frame.
        ''' </summary>
        <Extension>
        Public Function Text(shape As Shape) As String
            If shape.HasTextFrame <> MsoTriState.msoTrue Then Return String.Empty
            Return shape.TextFrame.TextRange.Text
        End Function

        <Extension>
        Public Sub SetText(shape As Shape, value As String)
            shape.TextFrame.TextRange.Text = value
        End Sub

        <Extension>
        Public Sub SetBold(shape As Shape, bold As Boolean)
            shape.TextFrame.TextRange.Font.Bold = If(bold, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Sub

        ''' <summary>
        ''' The text of a shape that holds some, else Nothing.
        ''' </summary>
        <Extension>
        Public Function GetNonEmptyTextRangeOrNothing(shape As Shape) As TextRange
            If shape.HasTextFrame <> MsoTriState.msoTrue OrElse shape.TextFrame.HasText <> MsoTriState.msoTrue Then Return Nothing
            Return shape.TextFrame.TextRange
        End Function

        ''' <summary>
        ''' Names the shape; a name PowerPoint refuses is logged and the fallback name, if given, is
        ''' tried instead, else the old name stays.
        ''' </summary>
        <Extension>
        Public Sub SaferSetName(shape As Shape, name As String, Optional fallbackName As String = Nothing)
            Try
                shape.Name = name
            Catch ex As Exception
                Log.Warning($"Could not name the shape '{name}'", ex)
                If fallbackName IsNot Nothing Then shape.SaferSetName(fallbackName)
            End Try
        End Sub

        ''' <summary>
        ''' True for a placeholder of the given master.
        ''' </summary>
        <Extension>
        Public Function IsPlaceholder(shape As Shape, master As Master) As Boolean
            Return master.Shapes.Placeholders.Cast(Of Shape)().Any(Function(placeholder) placeholder.Id = shape.Id)
        End Function

        ''' <summary>
        ''' True for a placeholder of the given layout.
        ''' </summary>
        <Extension>
        Public Function IsPlaceholder(shape As Shape, layout As CustomLayout) As Boolean
            Return layout.Shapes.Placeholders.Cast(Of Shape)().Any(Function(placeholder) placeholder.Id = shape.Id)
        End Function

        <Extension>
        Public Function IsPlaceholderOfType(shape As Shape, types As IEnumerable(Of PpPlaceholderType)) As Boolean
            Return shape.IsPlaceholder() AndAlso types.Contains(shape.PlaceholderFormat.Type)
        End Function

        ''' <summary>
        ''' The shapes of a group, or the shape itself.
        ''' </summary>
        <Extension>
        Public Function InnerShapes(shape As Shape) As IEnumerable(Of Shape)
            If shape.IsGroupShape() Then Return shape.GroupItems.Cast(Of Shape)()
            Return New Shape() {shape}
        End Function

        ''' <summary>Copies the shape and pastes it into <paramref name="destinationShapes"/>; returns the pasted range.</summary>
        <Extension>
        Public Function CopyPasteFunctionToShapes(shape As Shape, destinationShapes As Shapes) As ShapeRange
            Return ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Function()
                                                                       shape.Copy()
                                                                       Return destinationShapes.Paste()
                                                                   End Function)
        End Function

    End Module
End Namespace
