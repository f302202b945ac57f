' Builds the agenda refresh step that matches a requested OperationTypes value, taking each step's
' inputs from the shared IOperationContext. Create calls CreateOperation to get the concrete step
' and, when the context asks for it, wraps that result once more in WithDoEventsAfter. Most steps
' are wrapped in Decorators.Dispatched. RemoveUnexpectedSubsectionDividers, SpreadSectionNames,
' RefreshBreadcrumb, UpdatePagination, UpdateDividersVisibility and RemoveLockedSlideWatermarks
' are returned without that wrapper. Several steps receive the same context objects, such as
' Algorithm, TocShapes and PresentationAsTocItem, so they all act on one shared presentation
' state.
Imports System.ComponentModel
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.PowerPoint.TOCV3.Refresh

Namespace PowerPoint.TOCV3.Operations
Public Class AgendaOperationFactory
    Implements IAgendaOperationFactory

    ''' <summary>
    ''' Kept only for the UpdateLockedSlideWatermarks case; no other operation type uses it.
    ''' </summary>
    Private ReadOnly _lockedSlideWatermarker As ILockedSlideWatermarker

    Public Sub New(lockedSlideWatermarker As ILockedSlideWatermarker)
        _lockedSlideWatermarker = lockedSlideWatermarker
    End Sub

    ''' <summary>
    ''' The DoEvents wrapper is applied after CreateOperation, so it is always the outermost layer.
    ''' For example, MigrateReminders with WithDoEvents set becomes
    ''' WithDoEventsAfter(Dispatched(MigrateReminders)).
    ''' </summary>
    Public Function Create(type As OperationTypes, context As IOperationContext) As IAgendaOperation Implements IAgendaOperationFactory.Create
        Dim agendaOperation = CreateOperation(type, context)
        If context.WithDoEvents Then
            agendaOperation = New Decorators.WithDoEventsAfter(agendaOperation, context.TocController)
        End If
        Return agendaOperation
    End Function

    ''' <summary>
    ''' Each call builds a new instance that captures context values at that moment, such as the
    ''' RecreateDividersOrEverything and DisplayWarningMessages flags.
    ''' </summary>
    Private Function CreateOperation(type As OperationTypes, context As IOperationContext) As IAgendaOperation
        Select Case type
            Case OperationTypes.MigrateReminders
                Return New Decorators.Dispatched(New MigrateReminders(context.RemindersMigrator, context.TocShapes.ReminderShapes))
            Case OperationTypes.RefreshAgendaTree
                Return New Decorators.Dispatched(New RefreshAgendaTree(context.PresentationAsTocItem, context.Algorithm))
            Case OperationTypes.ReloadAgendaOutlineFromTree
                Return New Decorators.Dispatched(New ReloadAgendaOutlineFromTree)
            Case OperationTypes.RefreshGlobalAgendaSlides
                Return New Decorators.Dispatched(New RefreshAgendaGlobalSlides(context.Algorithm, context.TocShapes.ShapesForTocSlide, context.RecreateDividersOrEverything, context.DisplayWarningMessages))
            Case OperationTypes.RefreshSectionDividers
                Return New Decorators.Dispatched(New RefreshSectionDividers(context.Algorithm, context.TocShapes.ShapesForSectionDivider, context.RecreateDividersOrEverything, context.DisplayWarningMessages))
            Case OperationTypes.RefreshSubsectionDividers
                Return New Decorators.Dispatched(New RefreshSubSectionDividers(context.Algorithm, context.TocShapes.ShapesForSubSectionDivider, context.RecreateDividersOrEverything, context.DisplayWarningMessages))
            Case OperationTypes.DeleteContentSlideReminders
                ' Passes only the dictionary's values; MigrateReminders above receives the whole
                ' keyed dictionary instead.
                Return New Decorators.Dispatched(New DeleteContentSlideReminders(context.PresentationAsTocItem, context.TocShapes.ReminderShapes.Values))
            Case OperationTypes.RemoveUnexpectedSubsectionDividers
                Return New RemoveUnexpectedSubsectionDividers(context.PresentationAsTocItem)
            Case OperationTypes.SpreadSectionNames
                Return New SpreadSectionNames(context.Algorithm, context.TocShapes, context.RecreateDividersOrEverything)
            Case OperationTypes.RefreshFooters
                Return New Decorators.Dispatched(New RefreshFooters(context.FooterWrapper, context.PresentationAsTocItem, context.DisplayWarningMessages))
            Case OperationTypes.RefreshFootnotes
                Return New Decorators.Dispatched(New RefreshFootnotes(context.PresentationAsTocItem.Pres))
            Case OperationTypes.RefreshBreadcrumb
                Return New RefreshBreadcrumb(context.PresentationAsTocItem, context.TocShapes)
            Case OperationTypes.UnmarkPresentationForHardRefresh
                Return New Decorators.Dispatched(New UnmarkPresentationForHardRefresh(context.PresentationAsTocItem))
            Case OperationTypes.UpdatePagination
                Return New UpdatePagination(context.TocController)
            Case OperationTypes.UpdateSectionDividersVisibility
                Return New UpdateDividersVisibility(context.PresentationAsTocItem)
            Case OperationTypes.UpdateLockedSlideWatermarks
                ' UpdateLockedSlideWatermarks is mapped to RemoveLockedSlideWatermarks, using the
                ' presentation object and the watermarker given to the constructor.
                Return New RemoveLockedSlideWatermarks(context.PresentationAsTocItem.Pres, _lockedSlideWatermarker)
            Case Else
                ' Any value without a case, for example an integer cast to OperationTypes that
                ' names no member, throws here, and the exception reports the numeric value.
                Throw New InvalidEnumArgumentException(NameOf(type), CInt(type), GetType(OperationTypes))
        End Select
    End Function

End Class
End Namespace
