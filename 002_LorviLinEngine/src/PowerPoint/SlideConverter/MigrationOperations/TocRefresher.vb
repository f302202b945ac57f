' Refreshes the table of contents after slides have been copied, as one migration operation.
' ExecuteAsync asks SlideCopier whether the pasted range and target presentation need
' table-of-contents handling. If so, the range returned by TocMigrator replaces the input range.
' If not, the input range is passed on unchanged. Either way the result comes back in an already
' completed task.
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Contracts
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language

Namespace PowerPoint.SlideConverter.MigrationOperations

  Public Class TocRefresher
      Implements IMigrationOperation

      Private ReadOnly _targetPresentation As PPT.Presentation
      Private ReadOnly _tocMigrator As TocMigrator


      Public ReadOnly Property OperationName As String = Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.RefreshingToc Implements IMigrationOperation.OperationName

      Public Sub New(targetPresentation As PPT.Presentation, tocMigrator As TocMigrator)
          _targetPresentation = targetPresentation
          _tocMigrator = tocMigrator
      End Sub


      Public Function ExecuteAsync(slideRange As PPT.SlideRange) As Task(Of PPT.SlideRange) Implements IMigrationOperation.ExecuteAsync

          If SlideCopier.ShouldHandleToc(slideRange, _targetPresentation) Then
              ' Later operations receive the slide range that the migrator returns rather than the
              ' one passed in.
              slideRange = _tocMigrator.UpdateTocAfterCopyAndGetPastedSlides(slideRange)
          End If
          Return Task.FromResult(slideRange)
      End Function
  End Class

End Namespace
