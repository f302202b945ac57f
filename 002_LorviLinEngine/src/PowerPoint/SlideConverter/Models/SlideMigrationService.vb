' Migrates a set of slides into another presentation and returns the resulting report.
' MigrateSlides copies the slide range into a list and asks the sequence provider for the
' operations to run. It then hands both, with the target presentation, to the converter that
' produces the report.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters.DifferentPresentations
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Models
Public Class SlideMigrationService
    Implements ISlideMigrationService
    Private ReadOnly _slideConverterWithReport As SlideConverterWithReport
    Private ReadOnly _migrationOperationSequenceProvider As IMigrationOperationSequenceProvider
    
    Public Sub New(slideConverterWithReport As SlideConverterWithReport, migrationOperationSequenceProvider As IMigrationOperationSequenceProvider)
        _slideConverterWithReport = slideConverterWithReport
        _migrationOperationSequenceProvider = migrationOperationSequenceProvider
    End Sub
    
    Public Function MigrateSlides(sourceSlides As SlideRange, targetPresentation As Presentation) As MigrationBetweenPresentationsReport Implements ISlideMigrationService.MigrateSlides
        Dim sourceSlidesAsList As List(Of Slide) = sourceSlides.ToList
        ' The sequence is fetched on each call, so a provider that reads current settings reflects
        ' any changes saved since the previous migration.
        Dim migrationOperationSequence As MigrationOperationSequence = _migrationOperationSequenceProvider.GetMigrationOperationSequence()
        Dim report As MigrationBetweenPresentationsReport = _slideConverterWithReport.MigrateAndComputeReport(sourceSlidesAsList, targetPresentation, migrationOperationSequence)
        Return report
    End Function
End Class
End Namespace
