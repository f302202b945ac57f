' Assembles a ParagraphStylesConversion from decorator chains of paragraph style appliers. The
' choice depends on two flags: whether fonts are converted, and whether the source and target
' slide heights differ. A height difference adds font-size rounding to all three appliers. The
' bullet-level lookup is passed in as a delegate, so it reads styles from whichever layout and
' master it is given at call time.
Imports System
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.Paragraph
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations.ParagraphStyleConversion

Namespace PowerPoint.SlideConverter.MigrationOperations
    Public Class ParagraphStyleConversionFactory
        Implements IParagraphStyleConversionFactory

        Public Function GetParagraphStylesConversion(convertFont As Boolean, sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation, targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As ParagraphStylesConversion Implements IParagraphStyleConversionFactory.GetParagraphStylesConversion
            Dim roundFontSizes = SourceAndTargetHaveDifferentSlideHeights(sourcePresentation, targetPresentation)
            Dim paragraphStyleApplier = GetParagraphStyleApplier(convertFont, roundFontSizes)
            Dim defaultStyleApplier = GetDefaultStyleApplier(convertFont, roundFontSizes)
            Dim titlePlaceholderStyleApplier = GetTitlePlaceholderStyleApplier(roundFontSizes)
            Return New ParagraphStylesConversion(paragraphStyleApplier, defaultStyleApplier, titlePlaceholderStyleApplier, AddressOf BulletLevelStyle)
        End Function

        ''' <summary>
        ''' Gets the body placeholder styles from the layout and from the master, keeps one style
        ''' per indent level in each list, and lets BulletLevelToParagrahStyleMapping choose the
        ''' style for the bullet level from the two lists.
        ''' </summary>
        Private Shared Function BulletLevelStyle(bulletLevel As Integer, layout As Microsoft.Office.Interop.PowerPoint.CustomLayout, master As Microsoft.Office.Interop.PowerPoint.Master) As ParagraphStyle
            Dim layoutBodyPlaceholderStyles = ParagraphStyle.FromCustomLayout(layout)
            Dim layoutPlaceholderStyles = layoutBodyPlaceholderStyles.DistinctBy(Function(style) style.IndentLevel).ToList()
            Dim masterBodyPlaceholderStyles = ParagraphStyle.FromSlideMaster(AddressOf MasterFormat.GetMasterMainPlaceHolderOrNothing, master)
            Dim masterPlaceholderStyles = masterBodyPlaceholderStyles.DistinctBy(Function(style) style.IndentLevel).ToList()
            Return BulletLevelToParagrahStyleMapping.GetMatchingStyleForBulletLevel(bulletLevel, layoutPlaceholderStyles, masterPlaceholderStyles)
        End Function

        Private Shared Function SourceAndTargetHaveDifferentSlideHeights(sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation, targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
            ' Example: a source height of 540 and a target height of 405 give a ratio of 0.75,
            ' which is not almost 1, so font sizes are rounded. Equal heights give 1 and no
            ' rounding.
            Dim heightRatio = targetPresentation.PageSetup.SlideHeight / sourcePresentation.PageSetup.SlideHeight
            If heightRatio.AlmostEquals(1) Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Shared Function GetParagraphStyleApplier(convertFont As Boolean, roundFontSizes As Boolean) As IParagraphStyleApplier
            ' The base chain copies the style while keeping the paragraph's links, font style,
            ' baseline offset, size and colour. The optional wrappers below are added outside this
            ' chain, so rounding, when present, is the outermost layer.
            Dim paragraphStyleApplier As IParagraphStyleApplier = New FontColorPreserver(New FontSizePreserver(New FontBaselineOffsetPreserver(New FontStylePreserver(New LinkPreserver(New ParagraphStyleCopier())))))
            If Not convertFont Then
                ' Without font conversion, the original font name is also kept.
                paragraphStyleApplier = New FontNamePreserver(paragraphStyleApplier)
            End If
            If roundFontSizes Then
                paragraphStyleApplier = New FontSizeRounder(paragraphStyleApplier)
            End If
            Return paragraphStyleApplier
        End Function

        Private Shared Function GetDefaultStyleApplier(convertFont As Boolean, roundFontSizes As Boolean) As IParagraphStyleApplier
            ' Paragraphs that have no matching style get nothing applied unless fonts are
            ' converted or sizes rounded.
            Dim defaultStyleApplier As IParagraphStyleApplier = New DoNothingApplier()
            If convertFont Then
                defaultStyleApplier = New BodyFontApplier(defaultStyleApplier)
            End If
            If roundFontSizes Then
                defaultStyleApplier = New FontSizeRounder(defaultStyleApplier)
            End If
            Return defaultStyleApplier
        End Function

        ''' <summary>
        ''' Title placeholders never receive font changes; they get rounding only when slide heights
        ''' differ.
        ''' </summary>
        Private Shared Function GetTitlePlaceholderStyleApplier(roundFontSizes As Boolean) As IParagraphStyleApplier
            If roundFontSizes Then
                Return New FontSizeRounder(New DoNothingApplier())
            Else
                Return New DoNothingApplier()
            End If
        End Function
    End Class
End Namespace
