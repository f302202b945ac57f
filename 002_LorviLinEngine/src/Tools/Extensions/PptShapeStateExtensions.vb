Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Shape"/>: whether it can still be read, its place
    ''' and order on the slide, and its text.
    ''' </summary>
    Public Module PptShapeStateExtensions

        Private ReadOnly HeaderAndFooterPlaceholders As PpPlaceholderType() = {
            PpPlaceholderType.ppPlaceholderFooter,
            PpPlaceholderType.ppPlaceholderHeader,
            PpPlaceholderType.ppPlaceholderDate,
            PpPlaceholderType.ppPlaceholderSlideNumber
        }

        ''' <summary>
        ''' False once the shape has been deleted: reading it then fails.
        ''' </summary>
        <Extension>
        Public Function IsAccessible(shape As Shape) As Boolean
            Try
                Return shape.Id <> 0 OrElse shape.Name IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function

        <Extension>
        Public Function IsValid(shape As Shape) As Boolean
            Return shape IsNot Nothing AndAlso shape.IsAccessible()
        End Function

        ''' <summary>
        ''' The name of the shape, or Nothing when it cannot be read.
        ''' </summary>
        <Extension>
        Public Function TryGetName(shape As Shape) As String
            Try
                Return shape.Name
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        <Extension>
        Public Sub TryDelete(shape As Shape)
            Try
                shape.Delete()
            Catch ex As Exception
                Log.Warning($"Shape could not be deleted: {ex.Message}")
            End Try
        End Sub

        <Extension>
        Public Function TryHasTextFrame(shape As Shape) As Boolean
            Try
                Return shape.HasTextFrame = MsoTriState.msoTrue
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The text range of the shape, or Nothing for a shape without a text frame.
        ''' </summary>
        <Extension>
        Public Function GetTextRangeOrNothing(shape As Shape) As TextRange
            If Not shape.TryHasTextFrame() Then Return Nothing
            Return shape.TextFrame.TextRange
        End Function

        ''' <summary>
        ''' A placeholder whose text frame holds no text yet.
        ''' </summary>
        <Extension>
        Public Function IsEmptyPlaceHolder(shape As Shape) As Boolean
            Return shape.IsPlaceholder() AndAlso shape.TryHasTextFrame() AndAlso shape.TextFrame.HasText <> MsoTriState.msoTrue
        End Function

        <Extension>
        Public Function IsTitlePlaceholder(shape As Shape) As Boolean
            Return shape.IsPlaceholder() AndAlso ToolsPpt.IsTitlePlaceholder(shape)
        End Function

        ''' <summary>
        ''' A footer, header, date or slide number placeholder.
        ''' </summary>
        <Extension>
        Public Function IsFooterOrHeader(shape As Shape) As Boolean
            Return shape.IsPlaceholderOfType(HeaderAndFooterPlaceholders)
        End Function

        ''' <summary>
        ''' Whether the outline is shown; Nothing when it cannot be read.
        ''' </summary>
        <Extension>
        Public Function HasVisibleBorder(shape As Shape) As Boolean?
            Try
                Return shape.Line.Visible = MsoTriState.msoTrue
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The slide the shape lies on, through its groups; Nothing on a master or layout.
        ''' </summary>
        <Extension>
        Public Function ParentSlide(shape As Shape) As Slide
            Dim parent As Object = shape.Parent
            If TypeOf parent Is Shape Then Return DirectCast(parent, Shape).ParentSlide()
            Return TryCast(parent, Slide)
        End Function

        <Extension>
        Public Function SlideId(shape As Shape) As Integer
            Return shape.ParentSlide().SlideID
        End Function

        <Extension>
        Public Sub SendToBack(shape As Shape)
            shape.ZOrder(MsoZOrderCmd.msoSendToBack)
        End Sub

        <Extension>
        Public Sub BringToFront(shape As Shape)
            shape.ZOrder(MsoZOrderCmd.msoBringToFront)
        End Sub

        ''' <summary>
        ''' Sends the shape backward one step at a time until its z-order position is
        ''' <paramref name="zOrderPosition"/> or it can go no further back.
        ''' </summary>
        <Extension>
        Public Sub SendBackwardUntil(shape As Shape, zOrderPosition As Integer)
            Dim previousPosition As Integer = Integer.MaxValue
            While shape.ZOrderPosition > zOrderPosition AndAlso shape.ZOrderPosition < previousPosition
                previousPosition = shape.ZOrderPosition
                shape.ZOrder(MsoZOrderCmd.msoSendBackward)
            End While
        End Sub

        ''' <summary>
        ''' Applies the format picked up last; a shape that refuses it is logged and left as it is.
        ''' </summary>
        <Extension>
        Public Sub SaferApplyFormat(shape As Shape)
            Try
                shape.Apply()
            Catch ex As Exception
                Log.Warning($"Format could not be applied to shape: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Highlights in yellow the first occurrence of <paramref name="textToHighlight"/> in the
        ''' shape's text.
        ''' </summary>
        <Extension>
        Public Sub HighlightText(shape As Shape, textToHighlight As String)
            If String.IsNullOrEmpty(textToHighlight) OrElse Not shape.TryHasTextFrame() Then Return
            Dim textRange = shape.TextFrame2.TextRange
            Dim index = textRange.Text.IndexOf(textToHighlight, StringComparison.Ordinal)
            If index < 0 Then Return
            textRange.Characters(index + 1, textToHighlight.Length).Font.Highlight.RGB = RGB(255, 255, 0)
        End Sub

        <Extension>
        Public Function HasVisibleFill(shape As Shape) As Boolean?
            Try
                Return shape.Fill.Visible = MsoTriState.msoTrue
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The rotation of the shape in degrees, or 0 when it cannot be read.
        ''' </summary>
        <Extension>
        Public Function TryGetRotation(shape As Shape) As Single
            Try
                Return shape.Rotation
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' The outline of the shape, or Nothing for a shape that has none.
        ''' </summary>
        <Extension>
        Public Function TryGetShapeLine(shape As Shape) As Microsoft.Office.Interop.PowerPoint.LineFormat
            Try
                Return shape.Line
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        <Extension>
        Public Function GetTableOrNothing(shape As Shape) As Table
            If shape.HasTable <> MsoTriState.msoTrue Then Return Nothing
            Return shape.Table
        End Function

        <Extension>
        Public Function IsBodyPlaceHolder(shape As Shape) As Boolean
            Return shape.IsPlaceholderOfType({PpPlaceholderType.ppPlaceholderBody})
        End Function

        ''' <summary>
        ''' The presentation the shape belongs to, whether it lies on a slide, a layout or a master.
        ''' </summary>
        <Extension>
        Public Function ParentPresentation(shape As Shape) As Presentation
            Dim parent As Object = shape.Parent
            While parent IsNot Nothing AndAlso TypeOf parent IsNot Presentation
                parent = parent.Parent
            End While
            Return DirectCast(parent, Presentation)
        End Function

        ''' <summary>
        ''' Puts the top left corner of the shape at (<paramref name="left"/>, <paramref name="top"/>).
        ''' </summary>
        <Extension>
        Public Sub Move(shape As Shape, left As Single, top As Single)
            shape.Left = left
            shape.Top = top
        End Sub

        <Extension>
        Public Sub CenterInSlide(shape As Shape)
            With shape.ParentPresentation().PageSetup
                shape.Move((.SlideWidth - shape.Width) / 2, (.SlideHeight - shape.Height) / 2)
            End With
        End Sub

    End Module
End Namespace
