' Turns an operation context into a runnable refresh sequence. It decides which agenda operation
' types apply and in what order, has the injected operation factory build each one with the same
' context, and wraps the list in either a wait-window sequence or a background sequence. The list
' order is the execution order.
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations

Namespace PowerPoint.TOCV3.Refresh

    Public Class RefreshSequenceFactory
        Implements IRefreshSequenceFactory

        Private ReadOnly _agendaOperationFactory As IAgendaOperationFactory

        Public Sub New(agendaOperationFactory As IAgendaOperationFactory)
            _agendaOperationFactory = agendaOperationFactory
        End Sub


        Public Function CreateSequence(
            context As IOperationContext,
            Optional showWaitWindow As Boolean = False
        ) As IRefreshSequence Implements IRefreshSequenceFactory.CreateSequence

            Dim steps = GetSteps(context)

            ' The steps are built before this choice, so both kinds of sequence run the same
            ' operations; only the user interface differs.
            If showWaitWindow Then
                Return New RefreshSequenceWithWaitWindow(steps)
            End If

            Return New BackgroundRefreshSequence(steps)

        End Function

        ''' <summary>
        ''' Example: a RefreshThumbnailsOnly scope with an unconfigured breadcrumb and no subsection
        ''' slides yields eleven operations. It skips the outline reload, subsection dividers,
        ''' reminder deletion, breadcrumb and unmark steps.
        ''' </summary>
        Private Function GetSteps(context As IOperationContext) As IList(Of IAgendaOperation)

            Dim recreateEverything = context.RefreshScope = RefreshScopes.RecreateEverything

            Dim operationTypeList = New List(Of OperationTypes) From {
                OperationTypes.UpdateLockedSlideWatermarks,
                OperationTypes.MigrateReminders,
                OperationTypes.RefreshAgendaTree
            }

            If context.RefreshScope <> RefreshScopes.RefreshThumbnailsOnly Then
                operationTypeList.Add(OperationTypes.ReloadAgendaOutlineFromTree)
            End If

            operationTypeList.Add(OperationTypes.RefreshGlobalAgendaSlides)
            operationTypeList.Add(OperationTypes.RefreshSectionDividers)

            ' The option is read once, at build time, so changing it later does not alter a
            ' sequence that has already been created.
            If context.PresentationAsTocItem.tocOptions.SubSectionsHaveSlide Then
                operationTypeList.Add(OperationTypes.RefreshSubsectionDividers)
            End If

            If recreateEverything Then
                operationTypeList.Add(OperationTypes.DeleteContentSlideReminders)
            End If

            operationTypeList.Add(OperationTypes.SpreadSectionNames)
            operationTypeList.Add(OperationTypes.RemoveUnexpectedSubsectionDividers)
            operationTypeList.Add(OperationTypes.RefreshFooters)
            operationTypeList.Add(OperationTypes.RefreshFootnotes)

            ' Breadcrumbs are refreshed for every scope except thumbnails-only; under
            ' thumbnails-only they are refreshed only when the breadcrumb is configured.
            If context.RefreshScope <> RefreshScopes.RefreshThumbnailsOnly OrElse
                context.TocShapes.BreadcrumbState <> PowerpointToolbox.TOCV3.Breadcrumb.BreadcrumbStates.NotConfigured Then
                operationTypeList.Add(OperationTypes.RefreshBreadcrumb)
            End If

            operationTypeList.Add(OperationTypes.UpdateSectionDividersVisibility)
            operationTypeList.Add(OperationTypes.UpdatePagination)

            ' Placed last, so the hard-refresh mark is cleared only after every earlier step of a
            ' full recreate has run.
            If recreateEverything Then
                operationTypeList.Add(OperationTypes.UnmarkPresentationForHardRefresh)
            End If

            Return operationTypeList.Select(
                Function(type) _agendaOperationFactory.Create(type, context)
            ).ToList()

        End Function

    End Class
End Namespace
