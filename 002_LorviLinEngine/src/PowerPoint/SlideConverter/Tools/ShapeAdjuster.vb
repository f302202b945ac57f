' Reapplies source-slide formatting to shapes pasted onto another slide, and rescales them when
' the two slide masters differ in size. AdjustShapes stores both masters' dimensions and ratios in
' fields, has ShapeSorter classify the source shapes, and pairs each source shape with its pasted
' counterpart through ShapesMapper. Every paired shape gets its run font sizes and paragraph
' alignments copied, recursing into groups. Size and center position are also rescaled for excess
' placeholders with content and fake placeholders, and for simple shapes only when the page setup
' changed. The fields are set only in AdjustShapes, so the other instance methods rely on it
' running first.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Logging

Namespace PowerPoint.SlideConverter.Tools
    Public Class ShapeAdjuster

        ''' <summary>
        ''' Relative tolerance for treating a rectangle or oval as a square or circle: the width and
        ''' height may differ by up to 2% of the larger side.
        ''' </summary>
        Public Const SquareAndCircleTolerance As Double = 0.02
        ''' <summary>
        ''' Largest gap, in points, between the scaled source size and the pasted font size that is
        ''' left as it is.
        ''' </summary>
        Private Const FontSizeTolerance As Double = 0.5
        Private _destSlide As MsPowerPoint.Slide
        Private _sourceSlide As MsPowerPoint.Slide
        Private _mapper As IShapesMapper
        Private _sourceMasterWidth As Single
        Private _sourceMasterHeight As Single
        Private _destMasterWidth As Single
        Private _destMasterHeight As Single
        ''' <summary>
        ''' Holds the same value as _heightRatio and is the factor used for font scaling.
        ''' </summary>
        Private _slidesSizeHeightRatio As Single
        Private _widthRatio As Single
        Private _heightRatio As Single
        ''' <summary>
        ''' True when either master dimension differs; it decides whether simple shapes are resized
        ''' and repositioned.
        ''' </summary>
        Private _pageSetupChangesBetweenPresentations As Boolean

        Friend Sub AdjustShapes(sourceSlide As MsPowerPoint.Slide, destSlide As MsPowerPoint.Slide)
            _sourceSlide = sourceSlide
            _destSlide = destSlide
            _mapper = New ShapesMapper(destSlide.Shapes.ToList)

            With _sourceSlide.Master
                _sourceMasterWidth = .Width
                _sourceMasterHeight = .Height
            End With

            With _destSlide.Master
                _destMasterWidth = .Width
                _destMasterHeight = .Height
            End With

            _widthRatio = _destMasterWidth / _sourceMasterWidth
            _heightRatio = _destMasterHeight / _sourceMasterHeight
            _slidesSizeHeightRatio = _destMasterHeight / _sourceMasterHeight
            _pageSetupChangesBetweenPresentations = _widthRatio <> 1F OrElse _heightRatio <> 1F

            Dim sorter = New ShapeSorter()
            sorter.ComputeTypesInStrictOrder(sourceSlide, destSlide)

            ' Only these three sorter categories are processed, so matched placeholders and empty
            ' excess placeholders are left untouched. The last two lists are rescaled even when
            ' the masters match, in which case both ratios are 1 and sizes stay the same.
            AdjustShapeInList(sorter.GetSourceShapesOfType(ShapeType.SimpleShape), _pageSetupChangesBetweenPresentations)
            AdjustShapeInList(sorter.GetSourceShapesOfType(ShapeType.ExcessPlaceHolderWithContent), True)
            AdjustShapeInList(sorter.GetSourceShapesOfType(ShapeType.FakePlaceholder), True)
        End Sub

        Private Sub AdjustShapeInList(sourceShapeList As IList(Of MsPowerPoint.Shape), adjustSizeAndPostion As Boolean)
            For Each sourceShape As MsPowerPoint.Shape In sourceShapeList
                Dim mappedDest = _mapper.GetCorrespondingShape(sourceShape)
                If mappedDest Is Nothing Then
                    ' A source shape with no pasted counterpart is logged and skipped, so one
                    ' failure does not stop the rest of the list.
                    Log.[Error]($"Shape Adjuster: failure to find the corresponding pasted shape (slide {DirectCast(sourceShape.Parent, MsPowerPoint.Slide).SlideNumber}, shape {sourceShape.Name}")
                    Continue For
                End If

                AdjustFontSizeAndAlignment(sourceShape, mappedDest)
                If adjustSizeAndPostion Then
                    AdjustSizeAndPositionToPageSizeChange(sourceShape, mappedDest)
                End If
            Next
        End Sub

        Private Sub AdjustFontSizeAndAlignment(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape)
            ' Groups take precedence: when both sides are groups, their items are paired by index
            ' and handled recursively, and no text check is made on the group itself.
            Dim isGroupShape As Boolean = shapeBeforePaste.IsGroupShape AndAlso shapeAfterPaste.IsGroupShape
            ' Text is only adjusted when both the source and the pasted shape contain text.
            Dim isTextFrame = shapeBeforePaste.HasTextFrame AndAlso shapeBeforePaste.TextFrame.HasText AndAlso shapeAfterPaste.HasTextFrame AndAlso
                       shapeAfterPaste.TextFrame2.HasText

            If isGroupShape Then
                Dim shapeAfterPasteList = shapeAfterPaste.GroupItems.ToList()
                Dim shapeBeforePasteList = shapeBeforePaste.GroupItems.ToList()

                For i As Integer = 0 To shapeAfterPasteList.Count() - 1
                    AdjustFontSizeAndAlignment(shapeBeforePasteList(i), shapeAfterPasteList(i))
                Next
            ElseIf isTextFrame Then
                Dim sourceRange = shapeBeforePaste.TextFrame.TextRange
                Dim destRange = shapeAfterPaste.TextFrame.TextRange
                AdjustFontSizeAtTextRangeLevel(sourceRange.RunList(), destRange.RunList())
                AdjustAlignment(sourceRange.ParagraphList(), destRange.ParagraphList())
            End If
        End Sub

        Private Sub AdjustFontSizeAtTextRangeLevel(sourceRuns As List(Of MsPowerPoint.TextRange), destinationRuns As List(Of MsPowerPoint.TextRange))
            ' Runs are paired by position up to the shorter list; any extra runs on either side
            ' keep their current size.
            Dim maxCount = Math.Min(sourceRuns.Count(), destinationRuns.Count())
            For i As Integer = 0 To maxCount - 1
                Dim destRun = destinationRuns(i)
                Dim srceRun = sourceRuns(i)

                AdjustFontSize(destRun, srceRun, _slidesSizeHeightRatio, FontSizeTolerance)
            Next
        End Sub

        Public Shared Sub AdjustFontSize(destinationRun As MsPowerPoint.TextRange, sourceRun As MsPowerPoint.TextRange, slideSizeRatio As Single, tolerance As Single)
            Dim destFont = destinationRun.Font
            Dim srcFont = sourceRun.Font
            PowerPointDefaultBehaviorWhenCopyingSlides(destFont, srcFont, slideSizeRatio, tolerance)
        End Sub

        Private Shared Sub PowerPointDefaultBehaviorWhenCopyingSlides(destinationFont As MsPowerPoint.Font, sourceFont As MsPowerPoint.Font,
                                                                      slideSizeRatio As Single, tolerance As Single)
            ' The ratio is capped at 1, so fonts shrink for a smaller master but never grow.
            ' Example: a 20 pt source with ratio 0.75 gives 15; a pasted size of 15.3 is within
            ' 0.5 and kept, while 18 is set to 15. With ratio 1.33 the target stays 20.
            Dim scaledSourceSize = sourceFont.Size * Math.Min(slideSizeRatio, 1.0F)
            If Math.Abs(scaledSourceSize - destinationFont.Size) > tolerance Then
                destinationFont.Size = scaledSourceSize
            End If
        End Sub

        Private Shared Sub AdjustAlignment(sourceParagraphs As List(Of MsPowerPoint.TextRange),
                          destinationParagraphs As List(Of MsPowerPoint.TextRange))
            ' Alignment is copied paragraph by paragraph up to the shorter list.
            Dim maxCount = Math.Min(sourceParagraphs.Count(), destinationParagraphs.Count())
            For i As Integer = 0 To maxCount - 1
                Dim destParagraph = destinationParagraphs(i).ParagraphFormat
                Dim sourceParagraph = sourceParagraphs(i).ParagraphFormat
                destParagraph.Alignment = sourceParagraph.Alignment
            Next
        End Sub

        Private Sub AdjustSizeAndPositionToPageSizeChange(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape)
            ' Connectors are neither resized nor moved.
            If shapeBeforePaste.Connector Then
                Exit Sub
            End If

            ' Size must be set before position, because the new Left and Top are computed from the
            ' pasted shape's updated width and height.
            AdjustShapeSize(shapeBeforePaste, shapeAfterPaste)
            AdjustShapeCenterPosition(shapeAfterPaste, shapeBeforePaste)
        End Sub

        Private Sub AdjustShapeSize(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape)
            ' The source's lock setting is written onto the pasted shape in the Finally block, so
            ' the temporary lock used for scaling does not remain, including after the early Exit
            ' Sub.
            Dim currentLockAspectRatioOnSourceShape = shapeBeforePaste.LockAspectRatio
            Try
                shapeAfterPaste.LockAspectRatio = ShouldRatioBePreserved(shapeBeforePaste, shapeAfterPaste)

                ' The critical dimension is scaled first. With the lock on, PowerPoint scales the
                ' other dimension proportionally and the second pass is skipped; on Office 2010
                ' the height is then recomputed from the source proportions. Without the lock the
                ' other dimension is scaled on its own, stretching the shape to the new page
                ' shape.
                ApplyDistortion(shapeBeforePaste, shapeAfterPaste, DimensionType.Critical)
                If shapeAfterPaste.LockAspectRatio Then
                    If OfficeVersionHelper.GetMajorVersionNumber() = Common.Enums.OfficeVersions.v2010 Then
                        RestoreSourceRatio(shapeBeforePaste, shapeAfterPaste)
                    End If
                    Exit Sub
                End If

                ApplyDistortion(shapeBeforePaste, shapeAfterPaste, DimensionType.NotCritical)
            Finally
                shapeAfterPaste.LockAspectRatio = currentLockAspectRatioOnSourceShape
            End Try
        End Sub

        Private Shared Function ShouldRatioBePreserved(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape) As Boolean
            Dim shapeType = shapeAfterPaste.Type
            ' Distortion is allowed only when the source lock is off, the pasted type is not
            ' flagged by ShouldNotBeDistorted, and the source is not a square or circle; every
            ' other case keeps the ratio.
            Return Not (shapeBeforePaste.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoFalse AndAlso Not shapeType.ShouldNotBeDistorted()) OrElse
                    IsSquareOrCircle(shapeBeforePaste)
        End Function

        Private Shared Function IsSquareOrCircle(shapeBeforePaste As MsPowerPoint.Shape) As Boolean
            Return IsOvalOrRectangle(shapeBeforePaste) AndAlso ShapeHasSameHeightAndWidth(shapeBeforePaste, SquareAndCircleTolerance)
        End Function

        Private Shared Function IsOvalOrRectangle(shapeAfterPaste As MsPowerPoint.Shape) As Boolean
            Dim type = shapeAfterPaste.AutoShapeType
            Dim isRectangle = type = Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle
            Dim isOval = type = Microsoft.Office.Core.MsoAutoShapeType.msoShapeOval

            Return isRectangle OrElse isOval
        End Function

        Friend Shared Function ShapeHasSameHeightAndWidth(shape As MsPowerPoint.Shape, tolerance As Double) As Boolean
            Dim width = shape.Width
            Dim height = shape.Height

            ' Example: 100 by 98 gives a delta of 2 and a difference of 2, so it counts as square;
            ' 100 by 97 does not.
            Dim delta As Double = Math.Max(width, height) * tolerance
            Return Math.Abs(width - height) <= delta
        End Function

        Private Sub ApplyDistortion(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape, type As DimensionType)
            Dim resultIsAsExpected = DidWidthToHeightRatioIncrease()
            ' When the width-to-height ratio grew, widthRatio exceeds heightRatio and height is
            ' critical; otherwise width is, so the critical dimension never gets the larger
            ' factor. Example: 720x540 to 960x540 gives 1.333 and 1, so height is scaled by 1 and
            ' a locked shape keeps its size, while an unlocked one is then widened by 1.333.
            If resultIsAsExpected = (type = DimensionType.Critical) Then
                ApplyDistortionToHeight(shapeBeforePaste, shapeAfterPaste)
            Else
                ApplyDistortionToWidth(shapeBeforePaste, shapeAfterPaste)
            End If
        End Sub

        Private Enum DimensionType
            Critical
            NotCritical
        End Enum

        Private Function DidWidthToHeightRatioIncrease() As Boolean
            Return _destMasterWidth / _destMasterHeight > _sourceMasterWidth / _sourceMasterHeight
        End Function

        Private Sub ApplyDistortionToHeight(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape)
            shapeAfterPaste.Height = shapeBeforePaste.Height * _heightRatio
        End Sub

        Private Sub ApplyDistortionToWidth(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape)
            shapeAfterPaste.Width = shapeBeforePaste.Width * _widthRatio
        End Sub

        Private Shared Sub RestoreSourceRatio(shapeBeforePaste As MsPowerPoint.Shape, shapeAfterPaste As MsPowerPoint.Shape)
            ' Unlocking first lets the height be set without PowerPoint changing the width again.
            shapeAfterPaste.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoFalse
            Dim oldWidth = shapeBeforePaste.Width
            ' With a zero source width the width ratio cannot be computed, so the pasted size is
            ' left as PowerPoint set it.
            If oldWidth = 0 Then
                Exit Sub
            End If

            Dim widthRatioPostPaste = shapeAfterPaste.Width / oldWidth
            shapeAfterPaste.Height = shapeBeforePaste.Height * widthRatioPostPaste
        End Sub

        Private Sub AdjustShapeCenterPosition(shapeAfterPaste As MsPowerPoint.Shape, shapeBeforePaste As MsPowerPoint.Shape)
            ' The source center is scaled by the page ratios and the resized pasted shape is
            ' centered on it. Example: center (360, 270) with ratios 1.333 and 1 becomes (480,
            ' 270), and a 200 pt wide shape then gets Left 380.
            Dim newCenterX = shapeBeforePaste.HorizontalCenter() * _widthRatio
            Dim newCenterY = shapeBeforePaste.VerticalMiddle() * _heightRatio
            shapeAfterPaste.Left = newCenterX - (shapeAfterPaste.Width / 2)
            shapeAfterPaste.Top = newCenterY - (shapeAfterPaste.Height / 2)
        End Sub
    End Class
End Namespace
