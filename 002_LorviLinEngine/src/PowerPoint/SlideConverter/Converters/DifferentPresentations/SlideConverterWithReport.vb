' Wraps a slide converter so that migrating slides into another presentation also selects the new
' slides there and returns a report with both presentation paths, the source slide IDs and the IDs
' of the migrated slides.
#Region "Imports"

Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

#End Region

Namespace PowerPoint.SlideConverter.Converters.DifferentPresentations

    Public Class SlideConverterWithReport

#Region "Members"

        ''' <summary>
        ''' SourceSlideIds and SourcePresentation are read from this converter only after Migrate
        ''' has run.
        ''' </summary>
        Private ReadOnly _converter As SlideConverter

#End Region

#Region "Constructors"

        Public Sub New(converter As SlideConverter)
            _converter = converter
        End Sub

#End Region

#Region "Public Methods"

        Public Function MigrateAndComputeReport(sourceSlides As List(Of Slide),
                                                targetPresentation As Presentation,
                                                migrationOperationSequence As MigrationOperationSequence) _
            As MigrationBetweenPresentationsReport
            Dim sourceMigratedSlides = _converter.Migrate(sourceSlides, targetPresentation, migrationOperationSequence)
            ' If Migrate yields Nothing, no slides are selected and the caller gets Nothing
            ' instead of a report.
            If sourceMigratedSlides Is Nothing Then
                Return Nothing
            End If
            Dim sourceSlideIds = _converter.SourceSlideIds
            ' Keeps the order in which Migrate returned the slides.
            Dim targetSlideIds = sourceMigratedSlides.Select(Function(slide) slide.SlideID).ToArray()
            SlideConverterHelper.SelectSlidesByID(targetPresentation, targetSlideIds)
            Dim migrationBetweenPresentationsReport = New MigrationBetweenPresentationsReport(
                _converter.SourcePresentation.FullName, targetPresentation.FullName, sourceSlideIds, targetSlideIds)
            Return migrationBetweenPresentationsReport
        End Function

#End Region

    End Class

End Namespace
