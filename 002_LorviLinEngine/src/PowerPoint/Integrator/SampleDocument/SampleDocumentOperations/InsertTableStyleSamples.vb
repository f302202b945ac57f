' Adds table style samples to a sample presentation by handing the slides collection, the table
' style service and the title-only layout to TableStyleSamplesInserter, which does all the slide
' work. Insertion runs synchronously on the calling thread before the completed task is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class InsertTableStyleSamples
    Implements ISampleDocumentOperation

    Private ReadOnly _tableStyleService As ITableStyleService
    Private ReadOnly _titleOnlyLayout As CustomLayout

    Public Sub New(tableStyleService As ITableStyleService, titleOnlyLayout As CustomLayout)
        Me._tableStyleService = tableStyleService
        Me._titleOnlyLayout = titleOnlyLayout
    End Sub

    Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        Dim tableStyleInserter As TableStyleSamplesInserter = New TableStyleSamplesInserter(newPresentation.Slides, _tableStyleService, _titleOnlyLayout)
        tableStyleInserter.Insert()
        Return TaskExtensions2.CompletedTask
    End Function
End Class
End Namespace
