' Lists the agenda operation kinds that IAgendaOperationFactory.Create turns into operations. The
' members take implicit values from MigrateReminders at 0 to UpdateLockedSlideWatermarks at 15, so
' inserting a member shifts every later value.
Namespace PowerPoint.TOCV3.Operations
Public Enum OperationTypes
    MigrateReminders
    RefreshAgendaTree
    RefreshGlobalAgendaSlides
    RefreshSectionDividers
    RefreshSubsectionDividers
    DeleteContentSlideReminders
    SpreadSectionNames
    RefreshFooters
    RefreshBreadcrumb
    UnmarkPresentationForHardRefresh
    ReloadAgendaOutlineFromTree
    RemoveUnexpectedSubsectionDividers
    UpdateSectionDividersVisibility
    UpdatePagination
    RefreshFootnotes
    UpdateLockedSlideWatermarks
End Enum
End Namespace
