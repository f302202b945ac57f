Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.MigrationOperations

''' <summary>
''' Copy's and pastes in chunks the slides into the target presentation and if required, performs some TOC modification
''' </summary>
''' <seealso cref="IMigrationOperation" />
Public Class SlideCopier
    Implements IMigrationOperation


    Private ReadOnly Property CanHandleToc As Boolean

    Private ReadOnly Property TargetPresentation As Presentation

    Private ReadOnly Property TocMigrator As TocMigrator

    Public Sub New(targetPresentation As Presentation, tocMigrator As TocMigrator, Optional canHandleToc As Boolean = True)
        Me.TargetPresentation = targetPresentation
        Me.CanHandleToc = canHandleToc
        Me.TocMigrator = tocMigrator
    End Sub

    Public ReadOnly Property OperationName As String = Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.CopyingSlides Implements IMigrationOperation.OperationName

    Public Function ExecuteAsync(slideRange As SlideRange) As Task(Of SlideRange) Implements IMigrationOperation.ExecuteAsync
        Return Task.FromResult(RunWithLogs(Function() CopyPaste(slideRange)).Invoke())
    End Function

    Private Shared Function RunWithLogs(func As Func(Of SlideRange)) As Func(Of SlideRange)
        Return Function()
                   Log.Info("Slide Migration Operations : Executing SlideCopier")
                   Dim result As SlideRange = func.Invoke()
                   Log.Info("Slide Migration Operations : Finished Executing SlideCopier")
                   Return result
               End Function
    End Function

    Private Function CopyPaste(slides As SlideRange) As SlideRange
        If CanHandleToc AndAlso ShouldHandleToc(slides, TargetPresentation) Then
            Return InsertAndHandleToc(slides)
        End If
        Return Insert(slides)
    End Function

    Public Shared Function ShouldHandleToc(sourceSlides As SlideRange, targetPresentation As Presentation) As Boolean
        Return If(HasTocDesign(targetPresentation), True, sourceSlides.ToList().Any(Function(slide As Slide) slide.IsAgendaSlideOrSectionOrSubsectionDivider()))
    End Function

    Public Shared Function HasTocDesign(presentation As Presentation) As Boolean
        Try
            Dim designs As Designs = presentation.Designs
            Dim design As Design = designs("LorviLin Table Of Content Master (do not edit)")
            Return True
        Catch
        End Try
        Return False
    End Function

    Private Function InsertAndHandleToc(slides As SlideRange) As SlideRange
        TocMigrator.PrepareSourceAndDestinationForCopy()
        slides = Insert(slides)

        Return slides
    End Function

    Private Function Insert(slides As SlideRange) As SlideRange
        Log.Info("Slide Migration : Insert")
        slides = InsertInTargetPresentation(slides)

        Return slides
    End Function

    Private Function InsertInTargetPresentation(slideRange As SlideRange) As SlideRange
        Dim insertPosition As Integer = ToolsPpt.GetInsertionLocationAfterFirstSelectedSlide(TargetPresentation.Windows(1))
        Dim positions = CopyPasteToWithBatches(slideRange, insertPosition)

        If positions Is Nothing Then
            Return slideRange
        End If

        Return TargetPresentation.Slides.Range(positions.ToArray())
    End Function

    ''' <summary>
    ''' Copies and pastes multiple slides in chunks to an insertPosition
    ''' </summary>
    Private Function CopyPasteToWithBatches(slideRange As SlideRange, insertPosition As Integer) As List(Of Integer)
        Dim presentation = slideRange(1).TryGetParentPresentation()

        If presentation Is Nothing Then
            Return Nothing
        End If

        Dim slideList = slideRange.ToList().OrderBy(Function(slide) slide.SlideIndex).ToList()
        Dim batches As Integer = Convert.ToInt32(Math.Ceiling(slideRange.Count / 7))

        For batchIndex = 0 To batches - 1
            Dim offset = batchIndex * 7

            Dim chunkIndexes = slideList.Skip(offset) _
                                       .Take(7) _
                                       .Select(Function(slide) slide.SlideIndex).ToList
            Dim position As Integer = insertPosition + offset
            CopyPasteToTargetPosition(presentation.Slides.Range(chunkIndexes.ToArray()), position)
        Next

        Return Enumerable.Range(insertPosition, slideList.Count).ToList()
    End Function

    Private Sub CopyPasteToTargetPosition(slides As SlideRange, insertPosition As Integer)
        Log.Info("Slide Migration : SafeClipBoardOperations Copy / Paste")

        slides.CopyPasteActionToSlides(TargetPresentation.Slides, insertPosition)

    End Sub
End Class
End Namespace
