' Clears the headers and footers on every slide in the range and returns the same range as a
' completed task.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Imports POWERPOINT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.MigrationOperations
Public Class FooterDeleter
    Implements IMigrationOperation

    Public ReadOnly Property OperationName As String = Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.AdjustingSlidesNewLayouts Implements IMigrationOperation.OperationName

    Public Function ExecuteAsync(slideRange As MsPOWERPOINT.SlideRange) As Task(Of MsPOWERPOINT.SlideRange) Implements IMigrationOperation.ExecuteAsync
        Log.Info("Slide Migration Operations : Executing FooterDeleter")
        ' Only the slides in the range are cleared. FooterInserter, which comes later in the
        ' operation order, turns the footer, date and slide number back on.
        For Each slide As MsPOWERPOINT.Slide In slideRange.ToList()
            With slide.HeadersFooters
                .Clear()
            End With
        Next
        Log.Info("Slide Migration Operations : Finished Executing FooterDeleter")
        Return Task.FromResult(slideRange)
    End Function
End Class
End Namespace
