' Describes a span of characters inside a shape's text by a 0-based start and a length within the
' shape's text range. From these it derives the span's text, a sub text range, whether the span is
' a whole word, and its on-slide rectangle. That rectangle is shifted by the shape location's
' ParentOffset and carries the shape's rotation. Slide, Presentation and Focus are all reached
' through the owning shape location.
Imports System.Drawing
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.SlideCheck.Locations
    Friend Class TextLocation
        Implements ITextLocation
        Public Sub New(shape As IShapeLocation, startIndexInShapeText0Based As Integer, length As Integer)
            Me.ShapeLocation = shape
            ' The text range is fetched once from the shape, and every later property indexes into
            ' this same adapter.
            ParentTextRange = shape.Shape.TextRange
            Me.StartIndexInShapeText0Based = startIndexInShapeText0Based
            Me.Length = length
        End Sub

        Public ReadOnly Property ShapeLocation As IShapeLocation Implements ITextLocation.ShapeLocation
        Public ReadOnly Property ParentTextRange As ITextRangeAdapter Implements ITextLocation.ParentTextRange
        Public ReadOnly Property SubTextRange As ITextRangeAdapter Implements ITextLocation.SubTextRange
            Get
                ' The 0-based start is shifted by one before it goes to GetSubTextRange. For
                ' example, start 0 and length 3 request characters 1 through 3.
                Return ParentTextRange.GetSubTextRange(StartIndexInShapeText0Based + 1, Length)
            End Get
        End Property
        Public ReadOnly Property Text As String Implements ITextLocation.Text
            Get
                ' Substring uses the 0-based start directly and throws ArgumentOutOfRangeException
                ' if start plus length exceeds the text length.
                Return ParentTextRange.Text.Substring(StartIndexInShapeText0Based, Length)
            End Get
        End Property
        Public Property StartIndexInShapeText0Based As Integer Implements ITextLocation.StartIndexInShapeText0Based
        Public ReadOnly Property LastCharIndex As Integer Implements ITextLocation.LastCharIndex
            Get
                ' This is an inclusive end index: start 4 with length 3 gives 6, and a zero length
                ' gives start minus 1.
                Return Me.StartIndexInShapeText0Based + Me.Length - 1
            End Get
        End Property
        Public Property Length As Integer Implements ITextLocation.Length
        Public ReadOnly Property IsAWord As Boolean Implements ITextLocation.IsAWord
            Get
                Dim letters = CharHelper _
                    .GetAllLetters _
                    .ToArray
                ' OrElse short-circuits, so index start-1 is read only when start is above 0. A
                ' span counts as bounded at its start when no letter precedes it. In "a cat",
                ' start 2 has a space before it and is bounded.
                Dim startWithBound = Me.StartIndexInShapeText0Based = 0 OrElse Not letters.Contains(ParentTextRange.Text(Me.StartIndexInShapeText0Based - 1))
                ' The end check compares against ParentTextRange.Length. For "cats" with start 0
                ' and length 3, the following "s" is a letter, so the span is not a word.
                Dim endWithBound = Me.LastCharIndex + 1 = ParentTextRange.Length OrElse Not letters.Contains(ParentTextRange.Text(Me.LastCharIndex + 1))
                If Not startWithBound Then
                    Return False
                End If
                Return endWithBound
            End Get
        End Property

        Public ReadOnly Property Presentation As IPresentationAdapter Implements ILocation.Presentation
            Get
                Return Slide.Presentation
            End Get
        End Property

        Public ReadOnly Property Slide As ISlideAdapter Implements ILocation.Slide
            Get
                Return ShapeLocation.Slide
            End Get
        End Property

        Public ReadOnly Property Rectangle As Tools.Powerpoint.RectangleWithRotation Implements ILocation.Rectangle
            Get
                ' Unlike SubTextRange, this call passes the 0-based start unchanged.
                Dim notAdjustedRectangle = ParentTextRange.GetPartialRectangle(Me.StartIndexInShapeText0Based, Me.Length)
                Dim offset = Me.ShapeLocation.ParentOffset
                ' Only the position is shifted by the offset, Item1 onto X and Item2 onto Y. A
                ' partial rectangle at (10,20) with offset (100,50) ends at (110,70), and its size
                ' is unchanged.
                Dim adjustedRectangle = New RectangleF(notAdjustedRectangle.X + offset.Item1,
                                                       notAdjustedRectangle.Y + offset.Item2,
                                                       notAdjustedRectangle.Width,
                                                       notAdjustedRectangle.Height)
                ' The whole shape's rotation is applied to the text span's rectangle.
                Dim rotation = Me.ShapeLocation.Shape.Geometry.Rotation
                Return New Tools.Powerpoint.RectangleWithRotation(rotation, adjustedRectangle, True)
            End Get
        End Property

        Public Sub Focus() Implements ILocation.Focus
            Me.ShapeLocation.Focus()
        End Sub
    End Class

End Namespace
