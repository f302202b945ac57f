' Builds the ordered list of migration operations that a slide conversion runs.
' GetParameterizedOperations takes each OperationType from a MigrationOperationSequence and passes
' it to CreateOperation together with the source and target presentations and the TOC migrator.
' CreateOperation creates a new object for that type, and for the two colour operations it also
' builds a tree of nested colour replacers. The font-conversion flag is read as each operation is
' created, and the result is passed to the operations that need it.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging

Namespace PowerPoint.SlideConverter.MigrationOperations
    Public Class MigrationOperationFactory

        Private ReadOnly _paragraphStyleConversionFactory As IParagraphStyleConversionFactory

        Private ReadOnly _layoutMatchingStrategy As Models.ILayoutMatchingStrategy

        ''' <summary>
        ''' When True, ConvertFont reports False whatever the user setting says.
        ''' </summary>
        Private _forceNotConvertFont As Boolean = False

        Public Sub New(paragraphStyleConversionFactory As IParagraphStyleConversionFactory, layoutMatchingStrategy As Models.ILayoutMatchingStrategy)
            _paragraphStyleConversionFactory = paragraphStyleConversionFactory
            _layoutMatchingStrategy = layoutMatchingStrategy
        End Sub

        ''' <summary>
        ''' The getter is evaluated again on each read, so a change to the user settings takes
        ''' effect for operations created afterwards.
        ''' </summary>
        Public Property ConvertFont As Boolean
            Get
                Return Not _forceNotConvertFont AndAlso Config.LocalSettings.UserSettings.Instance.SlideConverterOptions.ConvertFont
            End Get
            Set(value As Boolean)
                _forceNotConvertFont = value
            End Set
        End Property

        Public Function GetParameterizedOperations(sourceSlides As SlideRange, sourcePresentation As Presentation, targetPresentation As Presentation, migrationOperationSequence As MigrationOperationSequence, tocMigrator As Tools.TocMigrator) As List(Of IMigrationOperation)
            Log.Info("Slide Migration : Building list of migration operations")
            ' ToList builds every operation immediately. An unknown type therefore throws here,
            ' before any operation runs. Entries keep the sequence's order, and a type listed
            ' twice yields two separate instances.
            Dim migrationOperations = migrationOperationSequence.Value.[Select](Function(type) CreateOperation(type, sourceSlides, sourcePresentation, targetPresentation, tocMigrator)).ToList()
            Log.Info("Slide Migration : Finished Building list of migration operations")
            Return migrationOperations
        End Function

        Private Function CreateOperation(type As OperationType, sourceSlides As SlideRange, sourcePresentation As Presentation, targetPresentation As Presentation, tocMigrator As Tools.TocMigrator) As IMigrationOperation
            Select Case type
                Case OperationType.FooterDeleter
                    Return New FooterDeleter()
                Case OperationType.ColorFreezer
                    ' One shapeColorReplacer instance serves both free shapes and table cells, so
                    ' text inside cells is handled the same way as text in ordinary shapes. The
                    ' chain runs from slides to each shape, then from tables to rows to cells and
                    ' back to shapes.
                    Dim shapeColorReplacer = New ColorReplacement.ColorReplacers.ShapeColorReplacer(
                        New ColorReplacement.ColorReplacers.TextFrameColorReplacer(),
                        New ColorReplacement.ColorReplacers.TextFrame2ColorReplacer())
                    Dim ambiguousShapeColorReplacer = New ColorReplacement.ColorReplacers.AmbiguousShapeColorReplacer(
                        shapeColorReplacer,
                        New ColorReplacement.ColorReplacers.TableColorReplacer(
                            New ColorReplacement.ColorReplacers.RowColorReplacer(
                                New ColorReplacement.ColorReplacers.CellColorReplacer(shapeColorReplacer))))
                    Dim slidesColorReplacer = New ColorReplacement.ColorReplacers.SlidesColorReplacer(
                        New ColorReplacement.ColorReplacers.SlideColorReplacer(ambiguousShapeColorReplacer))
                    Return New ColorFreezer(slidesColorReplacer)
                ' Builds the same replacer tree as ColorFreezer, but wraps it in
                ' IgnoringTocShapesDecorator, so TOC shapes are excluded from theme binding while
                ' colour freezing still reaches them.
                Case OperationType.BindingColorToTheme
                    Dim shapeColorReplacer = New ColorReplacement.ColorReplacers.ShapeColorReplacer(
                        New ColorReplacement.ColorReplacers.TextFrameColorReplacer(),
                        New ColorReplacement.ColorReplacers.TextFrame2ColorReplacer())
                    Dim ignoringTocShapesDecorator = New ColorReplacement.ColorReplacers.IgnoringTocShapesDecorator(
                        New ColorReplacement.ColorReplacers.AmbiguousShapeColorReplacer(
                            shapeColorReplacer,
                            New ColorReplacement.ColorReplacers.TableColorReplacer(
                                New ColorReplacement.ColorReplacers.RowColorReplacer(
                                    New ColorReplacement.ColorReplacers.CellColorReplacer(shapeColorReplacer)))))
                    Dim slidesColorReplacer = New ColorReplacement.ColorReplacers.SlidesColorReplacer(
                        New ColorReplacement.ColorReplacers.SlideColorReplacer(ignoringTocShapesDecorator))
                    Return New BindColorsToTheme(slidesColorReplacer)
                ' Both copier types share one class; the Boolean argument is True only for
                ' SlideCopier, which distinguishes it from SlideCopierNoToc.
                Case OperationType.SlideCopierNoToc, OperationType.SlideCopier
                    Return New SlideCopier(targetPresentation, tocMigrator, (type = OperationType.SlideCopier))
                Case OperationType.LayoutConversion
                    ' Each LayoutConversion receives its own newly created preference repository,
                    ' while the layout matching strategy is shared across all the operations this
                    ' factory creates.
                    Return New LayoutConversion(sourceSlides, targetPresentation, New Models.SerializedLayoutConversionPreferenceRepository(), _layoutMatchingStrategy)
                Case OperationType.TocRefresher
                    Return New TocRefresher(targetPresentation, tocMigrator)
                Case OperationType.FontConverter
                    Return New FontConverter(targetPresentation)
                Case OperationType.ZalderenSlideCopier
                    Return New ZalderenSpecifics.ZalderenSlideCopier(targetPresentation, ConvertFont)
                Case OperationType.FooterInserter
                    Return New FooterInserter()
                Case OperationType.ParagraphStyleConversion
                    Return _paragraphStyleConversionFactory.GetParagraphStylesConversion(ConvertFont, sourcePresentation, targetPresentation)
                Case OperationType.PlaceholderFiller
                    Return New PlaceholderFiller()
                Case OperationType.MarginConversion
                    Return New MarginConversion(targetPresentation)
                Case Else
                    Throw New InvalidEnumArgumentException("unknown operation type")
            End Select
        End Function
    End Class
End Namespace
