' Makes the footer, date-and-time and slide-number placeholders visible on every slide in the
' range. Then, only when the owning presentation has a TOC design, it asks the active TOC
' controller to refresh the footers. It comes after FooterDeleter in the operation order, which
' cleared the same headers and footers.
Imports Microsoft.Office
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions

Imports POWERPOINT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.MigrationOperations
Public Class FooterInserter
    Implements IMigrationOperation

    Public ReadOnly Property OperationName As String = Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.AdjustingSlidesNewLayouts Implements IMigrationOperation.OperationName

    Public Function ExecuteAsync(slideRange As MsPOWERPOINT.SlideRange) As Task(Of MsPOWERPOINT.SlideRange) Implements IMigrationOperation.ExecuteAsync
        Log.Info("Slide Migration Operations : Executing FooterInserter")
        ' All three visibility flags are set on each slide's own HeadersFooters, whether or not
        ' the presentation uses a TOC design.
        For Each slide As MsPOWERPOINT.Slide In slideRange.ToList()
            With slide.HeadersFooters
                With .Footer
                    .Visible = Core.MsoTriState.msoTrue
                End With
                With .DateAndTime
                    .Visible = Core.MsoTriState.msoTrue
                End With
                With .SlideNumber
                    .Visible = Core.MsoTriState.msoTrue
                End With
            End With
        Next

        ' The range's Parent is cast directly to a Presentation; any other parent type makes
        ' DirectCast throw.
        Dim presentation = DirectCast(slideRange.Parent, MsPOWERPOINT.Presentation)
        Dim hasTocDesign = SlideCopier.HasTocDesign(presentation)

        ' Update footer
        If Not hasTocDesign Then Return Task.FromResult(slideRange)
        ' This is reached only for TOC-designed presentations. The early return above also skips
        ' the finish log entry.
        Dim tocController = TocControllerProvider.GetActiveController(presentation)
        tocController.UpdateFooters(False)

        Log.Info("Slide Migration Operations : Finished Executing FooterInserter")
        Return Task.FromResult(slideRange)
    End Function
End Class
End Namespace
