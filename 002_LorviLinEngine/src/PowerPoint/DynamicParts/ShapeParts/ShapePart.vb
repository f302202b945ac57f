' Wraps a PowerPoint placeholder shape tagged with a field key and replaces it either with stored
' shapes or by filling it with an image. The placeholder's width, height, top and left are
' captured at construction. When an image is inserted, the shape is resized to the image's aspect
' ratio according to Options.Fit, then repositioned within the captured box according to
' Options.Align. Size must be adjusted before position, because the alignment math compares the
' new width and height against the captured originals.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.DynamicParts.ShapeParts
    Public Class ShapePart : Implements IShapePart
        Public ReadOnly Property Id As String Implements IShapePart.Id
        ''' <summary>
        ''' Parsed from the tag by ShapePartOptionsDTO.FromString, defaulting to TopLeft alignment
        ''' and Both fit.
        ''' </summary>
        Friend ReadOnly Property Options As ShapePartOptionsDTO
        Private ReadOnly _placeholder As Microsoft.Office.Interop.PowerPoint.Shape
        ''' <summary>
        ''' Snapshot of the placeholder geometry, so resizing _placeholder later does not move the
        ''' reference box used by FitBoth and the alignment methods.
        ''' </summary>
        Private ReadOnly _originalWidth As Single
        Private ReadOnly _originalHeight As Single
        Private ReadOnly _originalTop As Single
        Private ReadOnly _originalLeft As Single
        Private ReadOnly _imageTool As IImageTool

        Public Sub New(ByVal id As String, ByVal placeholder As Microsoft.Office.Interop.PowerPoint.Shape, ByVal options As ShapePartOptionsDTO, ByVal imageTool As IImageTool)
            Me.Id = id
            _placeholder = placeholder
            Me.Options = options
            _originalWidth = _placeholder.Width
            _originalHeight = _placeholder.Height
            _originalTop = _placeholder.Top
            _originalLeft = _placeholder.Left
            _imageTool = imageTool
        End Sub

        ''' <summary>
        ''' Marks the placeholder with a highlighted, centred missing-image message in place of an
        ''' image.
        ''' </summary>
        Public Sub SetMissingImageText()
            Try
                _placeholder.SetText(Messages.TemplateWizard.MissingImage)
                _placeholder.HighlightText(Messages.TemplateWizard.MissingImage)
                _placeholder.TextFrame.TextRange.ParagraphFormat.Alignment = Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignCenter
            Catch ex As Exception
                ' Image path not found or shape type cannot hold a text
                ' image not replaced but do not intercept error (the rest of the document might be valid)
            End Try

        End Sub

        Public Sub DeletePlaceholder()
            _placeholder.Delete()
        End Sub

        Public Sub ReplaceShapePart(ByVal shape As ICache(Of IStoredShape))
            Dim shapeInserter = New ShapesInserter(shape, LorviLinActions.InsertContent)
            ' The inserter is given the placeholder together with the Shapes collection of its
            ' parent slide, layout or master.
            shapeInserter.InsertAndReplace(_placeholder, GetParentShapeList(_placeholder))
        End Sub

        Public Sub ReplaceShapePart(ByVal imagePath As String)
            Dim imageSize = _imageTool.GetSize(imagePath)
            ' The ratio is height over width, so an 800x400 image gives 0.5. Dividing two Integers
            ' with / yields a Double, which Convert.ToSingle narrows.
            AdjustSize(Convert.ToSingle(imageSize.Height / imageSize.Width))
            AdjustPosition()
            ' Clears the tag text before filling so that only the picture shows in the shape.
            _placeholder.SetText(String.Empty)
            _placeholder.Fill.UserPicture(imagePath)
        End Sub

        Private Function GetParentShapeList(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Shapes
            Try
                ' Parent is late-bound. A parent without a Shapes member raises
                ' MemberAccessException and an unexpected type raises InvalidCastException, and
                ' both are rethrown with the parent's type name.
                Return shape.Parent.Shapes
            Catch ex As InvalidCastException
                Throw New InvalidCastException($"Expected shape.Parent.Shapes to be of type {NameOf(Microsoft.Office.Interop.PowerPoint.Shapes)}, found {TypeName(shape.Parent.Shapes)}, shape.Parent is of type: {TypeName(shape.Parent)}")
            Catch e As MemberAccessException
                Throw New InvalidCastException($"shape.Parent does not have a Shapes member, type: {TypeName(shape.Parent)}")
            End Try
        End Function

        Private Sub AdjustSize(ByVal ratio As Single)
            Select Case Options.Fit
                Case ShapeFits.Both
                    FitBoth(ratio)
                Case ShapeFits.Height
                    FitHeight(ratio)
                Case ShapeFits.Width
                    FitWidth(ratio)
                Case Else
                    Throw New InvalidEnumArgumentException($"Unknown value {Options.Fit} for {TypeName(Options.Fit)}")
            End Select
        End Sub

        Private Sub FitBoth(ByVal ratio As Single)
            ' Compares the box's height/width ratio with the image's ratio so the image always
            ' fits inside the original box. For a 100-wide by 200-tall box and an image ratio of
            ' 0.5, 2 >= 0.5, so the width stays 100 and the height becomes 50. Otherwise the
            ' height is kept and the width is narrowed.
            Dim shapeRatio = _originalHeight / _originalWidth
            If shapeRatio >= ratio Then
                FitWidth(ratio)
            Else
                FitHeight(ratio)
            End If
        End Sub

        Private Sub FitHeight(ByVal ratio As Single)
            ' Keeps the current height and derives the width; a height of 100 with a ratio of 0.5
            ' gives a width of 200.
            _placeholder.Width = _placeholder.Height / ratio
        End Sub

        Private Sub FitWidth(ByVal ratio As Single)
            ' Keeps the current width and derives the height; a width of 100 with a ratio of 0.5
            ' gives a height of 50.
            _placeholder.Height = _placeholder.Width * ratio
        End Sub

        Private Sub AdjustPosition()
            Select Case Options.Align
                Case ShapeAlignements.Center
                    AlignShapeCenters()
                Case ShapeAlignements.TopLeft
                    ' Do nothing here. This is the default alignement.
                Case ShapeAlignements.BottomLeft
                    AlignShapesBottom()
                Case Else
                    Throw New InvalidEnumArgumentException($"Unknown value {Options.Align} for {TypeName(Options.Align)}")
            End Select
        End Sub

        Private Sub AlignShapeCenters()
            ' Offsets by half the size difference on each axis so the resized shape shares the
            ' original box's centre. An original height of 200 and a new height of 50 move the top
            ' down by 75.
            _placeholder.Top = _originalTop + (_originalHeight - _placeholder.Height) / 2
            _placeholder.Left = _originalLeft + (_originalWidth - _placeholder.Width) / 2
        End Sub

        Private Sub AlignShapesBottom()
            ' Moves the top so the new bottom edge sits on the original bottom edge, leaving the
            ' left unchanged.
            _placeholder.Top = _originalTop + _originalHeight - _placeholder.Height
        End Sub
    End Class
End Namespace
