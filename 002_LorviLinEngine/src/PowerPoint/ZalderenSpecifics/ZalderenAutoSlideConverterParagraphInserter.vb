' Restyles the bulleted paragraphs on each slide to match the bullet placeholder of the slide's
' layout, or the master's main placeholder, while keeping size, spacing and color where the old
' presentation formatted them differently. ApplyToSlide first loads the reference paragraphs for
' the new layout and for the slide with the same index in the presentation to copy, then hands
' over to the base class. The base class calls ApplyParagraphStyle for each paragraph, which saves
' format and color, applies the base styling and restores what it saved. The saved values sit in
' instance fields, so each save is restored on the same paragraph before the next one starts.
Imports System.Collections.Generic
Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Creators
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.PowerPoint.Paragraph

Namespace PowerPoint.ZalderenSpecifics
    Class ZalderenAutoSlideConverterParagraphInserter : Inherits ParagraphInserterBase

        ''' <summary>
        ''' Compared with Font.Color.RGB; a target whose RGB equals this value does not trigger
        ''' color preservation when an old reference exists.
        ''' </summary>
        Private Const AutomaticColor As Long = -2147483648
        Private ReadOnly _presentationToCopy As Presentation
        ''' <summary>
        ''' Set in ApplyToSlide from the slide with the same index in the presentation to copy, and
        ''' read by GetReferenceParagraphInOldLayout; it stays Nothing until the first ApplyToSlide.
        ''' </summary>
        Private _bulletedParagraphsBefore As IEnumerable(Of TextRange)
        ''' <summary>
        ''' Fallback old-layout reference taken from the main placeholder of the slide master of the
        ''' presentation to copy.
        ''' </summary>
        Private ReadOnly _masterBeforeBulletedParagraphs As IEnumerable(Of TextRange)
        ''' <summary>
        ''' These fields and _colorStyle hold one paragraph's values between its Save call and its
        ''' matching Restore call.
        ''' </summary>
        Private _sizeBefore As Single
        Private _spaceBefore As Single
        Private _spaceWithin As Single
        Private _spaceAfter As Single
        Private _colorStyle As IColorStyle
        Private ReadOnly _status As IStatusDisplay
        Private _spaceBeforeIsInLines As MsoTriState
        Private _spaceWithinIsInLines As MsoTriState
        Private _spaceAfterIsInLines As MsoTriState

        Public Sub New(paragraphStyleApplier As IParagraphStyleApplier, presentationToCopy As Presentation, paragraphCompatibility As IParagraphCompatibility, Optional status As IStatusDisplay = Nothing)
            MyBase.New(paragraphStyleApplier, paragraphCompatibility)

            ' Starting reference found by passing Nothing to the master lookup; ApplyToSlide
            ' replaces it for every slide.
            BulletedParagraphs = GetShapeBulletedParagraphs(MasterFormat.GetMasterMainPlaceHolderOrNothing(Nothing))

            _presentationToCopy = presentationToCopy
            _status = status

            Dim masterMainPlaceHolder = MasterFormat.GetMasterMainPlaceHolderOrNothing(presentationToCopy.SlideMaster)
            _masterBeforeBulletedParagraphs = GetShapeBulletedParagraphs(masterMainPlaceHolder)
        End Sub

        Private Property BulletedParagraphs As IEnumerable(Of TextRange)

        Protected Overrides ReadOnly Property IsApplicable As Boolean
            Get
                ' With no bulleted reference paragraph there is no style to copy.
                Return BulletedParagraphs.Any()
            End Get
        End Property

        Private Function GetTargetIndentLevel(paragraph As TextRange) As Integer
            Dim bulletedList = BulletedParagraphs
            ' Max needs BulletedParagraphs to be non-empty, which is the condition IsApplicable
            ' reports.
            Dim currentLevel = (From p In bulletedList Select p.IndentLevel).Max()
            Return Increment(paragraph.IndentLevel, currentLevel)
        End Function

        ''' <summary>
        ''' Moves one level deeper but stops at the deepest reference level: with max 3, level 1
        ''' gives 2, and level 3 or 5 gives 3.
        ''' </summary>
        Private Shared Function Increment(current As Integer, max As Integer) As Integer
            Return If(current >= max,
                max,
                current + 1)
        End Function

        Protected Overrides Function GetStyleToApply(target As TextRange) As ParagraphStyle
            Dim contextIndentLevel = GetTargetIndentLevel(target)

            Dim orderedBulletedList = (From p In BulletedParagraphs Order By p.IndentLevel).ToList()

            ' Takes the shallowest reference at or below the wanted level; with references at
            ' levels 1, 2 and 4 and a wanted level of 3, the level 4 paragraph is used. If none
            ' matches, the deepest reference is used.
            Dim textReference = orderedBulletedList.FirstOrDefault(Function(p) p.IndentLevel >= contextIndentLevel)
            Return New ParagraphStyle(If(textReference,
                orderedBulletedList.LastOrDefault()))
        End Function

        Protected Overrides Sub ApplyToSlide(slide As Slide)
            Try
                ' These references are what GetStyleToApply reads during the base pass below.
                BulletedParagraphs = GetBulletedParagraphsFromSlide(slide)

                ' Any error here or in the base pass is logged, and the rest of that slide is left
                ' unconverted.
                Dim slideBefore = _presentationToCopy.Slides(slide.SlideIndex)
                _bulletedParagraphsBefore = GetBulletedParagraphsFromSlide(slideBefore)

                MyBase.ApplyToSlide(slide)
            Catch ex As Exception
                Log.Error($"Error while applying bullets in slide {slide.SlideIndex}", ex)
            End Try
        End Sub

        Private Shared Function GetBulletedParagraphsFromSlide(slide As Slide) As IEnumerable(Of TextRange)
            Dim layout = slide.CustomLayout

            ' Uses the first layout shape that is a body placeholder with a visible bullet; with
            ' no layout or no such shape, it falls back to the master's main placeholder.
            Dim shape = If(layout IsNot Nothing, layout.Shapes.ToList().FirstOrDefault(AddressOf IsBulletedPlaceHolder), Nothing)
            If shape Is Nothing Then shape = MasterFormat.GetMasterMainPlaceHolderOrNothing(slide.Master)

            Return GetShapeBulletedParagraphs(shape)
        End Function

        Private Shared Function IsBulletedPlaceHolder(shape As Shape) As Boolean
            ' Shapes on which IsBodyPlaceHolder throws are treated as not bulleted.
            Try
                If Not shape.IsBodyPlaceHolder Then Return False
            Catch e As Exception
                Return False
            End Try

            Dim range = shape.GetNonEmptyTextRangeOrNothing()
            If range Is Nothing Then Return False

            Return range.ParagraphList().Any(Function(paragraph) paragraph.HasVisibleBullets())
        End Function

        Protected Overrides Sub ApplyToSlideRange(slideRange As SlideRange)
            Dim slides = slideRange.ToList()
            For Each slide In slides
                If _status IsNot Nothing Then _status.Details = $"Converting bullet points: slide {slide.SlideIndex} / {slides.Count}"
                ApplyToSlide(slide)
            Next

            ' Runs once, after every slide in the range has been processed.
            ParagraphInserterBase.GetSelection().Unselect()
        End Sub

        Protected Overrides Function ApplyParagraphStyle(target As TextRange) As Boolean
            Dim referenceInOldPresentation = GetReferenceParagraphInOldLayout(target)
            ' AlmostEquals compares sizes loosely; with no old reference, or a reference of 20
            ' against a target of 18, the 18 is saved and put back after styling.
            Dim needsToHandleTextFormat As Boolean = referenceInOldPresentation Is Nothing OrElse Not referenceInOldPresentation.Font.Size.AlmostEquals(target.Font.Size)
            Dim targetColor As Integer = target.Font.Color.RGB
            ' AndAlso binds tighter than OrElse, so color is kept when there is no reference, or
            ' when the reference color differs and the target is not AutomaticColor.
            Dim needsToHandleColor As Boolean = referenceInOldPresentation Is Nothing OrElse referenceInOldPresentation.Font.Color.RGB <> targetColor AndAlso targetColor <> AutomaticColor

            ' The saves come before the base styling and the restores after it, because the base
            ' call overwrites these values.
            If needsToHandleTextFormat Then SaveTextFormat(target)
            If needsToHandleColor Then SaveTextColor(target)
            Dim result = MyBase.ApplyParagraphStyle(target)
            If needsToHandleTextFormat Then RestoreTextFormat(target)
            If needsToHandleColor Then RestoreTextColor(target)
            Return result
        End Function

        Private Function GetReferenceParagraphInOldLayout(target As TextRange) As TextRange
            ' Matches on exact indent level in the old slide's layout references, then in the old
            ' master's.
            Dim referenceParagraphInPresentation As TextRange = _bulletedParagraphsBefore.FirstOrDefault(Function(p) p.IndentLevel = target.IndentLevel)

            If referenceParagraphInPresentation Is Nothing Then
                referenceParagraphInPresentation = _masterBeforeBulletedParagraphs.FirstOrDefault(Function(p) p.IndentLevel = target.IndentLevel)
            End If

            Return referenceParagraphInPresentation
        End Function

        Private Sub SaveTextColor(target As TextRange)
            ' The color is captured as a style object, which RestoreTextColor applies back onto
            ' the font color.
            Dim creator As New ColorStyleCreator()
            _colorStyle = creator.CreateFrom(target.Font.Color)
        End Sub

        Private Sub SaveTextFormat(target As TextRange)
            _sizeBefore = target.Font.Size
            _spaceBeforeIsInLines = target.ParagraphFormat.LineRuleBefore
            _spaceWithinIsInLines = target.ParagraphFormat.LineRuleWithin
            _spaceAfterIsInLines = target.ParagraphFormat.LineRuleAfter
            _spaceBefore = target.ParagraphFormat.SpaceBefore
            _spaceWithin = target.ParagraphFormat.SpaceWithin
            _spaceAfter = target.ParagraphFormat.SpaceAfter
        End Sub
        Private Sub RestoreTextFormat(target As TextRange)
            target.Font.Size = _sizeBefore ' Mandatory - otherwise size is increased...

            ' The line rules set whether each spacing value counts in lines or in points, so they
            ' are restored ahead of the values.
            target.ParagraphFormat.LineRuleBefore = _spaceBeforeIsInLines
            target.ParagraphFormat.LineRuleWithin = _spaceWithinIsInLines
            target.ParagraphFormat.LineRuleAfter = _spaceAfterIsInLines

            target.ParagraphFormat.SpaceBefore = _spaceBefore
            target.ParagraphFormat.SpaceWithin = _spaceWithin
            target.ParagraphFormat.SpaceAfter = _spaceAfter
        End Sub

        Private Sub RestoreTextColor(target As TextRange)
            _colorStyle.ApplyTo(target.Font.Color)
        End Sub

        Public Shared Function GetShapeBulletedParagraphs(shape As Shape) As List(Of TextRange)
            ' A shape without non-empty text gives an empty list rather than Nothing, so callers
            ' can call Any and FirstOrDefault on it.
            Dim range = shape.GetNonEmptyTextRangeOrNothing()
            If range Is Nothing Then Return New List(Of TextRange)()

            Return range.ParagraphList().Where(Function(p) p.HasVisibleBullets()).ToList()
        End Function
    End Class
End Namespace
