' Bundles what one agenda refresh works with: the presentation as a TOC item, the algorithm, TOC
' shapes, the reminder migrator, the footer wrapper, used layouts and the controller. It also
' carries the RefreshScope and flags for warnings, recreation and DoEvents.
' IAgendaOperationFactory.Create and IRefreshSequenceFactory.CreateSequence both take this
' context, so the operations of one sequence can share the same objects through it.
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects
Imports LorviLin.Engine.PowerPoint.TOCV3.Options.Templates

Namespace PowerPoint.TOCV3.Refresh
Public Interface IOperationContext
    ReadOnly Property PresentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem
    ReadOnly Property Algorithm As PowerpointToolbox.TOCV3.TOCalgorithm
    ReadOnly Property TocShapes As PowerpointToolbox.TOCV3.TocShapes
    ReadOnly Property RemindersMigrator As RemindersMigrator
    ReadOnly Property DisplayWarningMessages As Boolean
    ReadOnly Property FooterWrapper As PowerpointToolbox.TOCV3.FooterWrapper
    ReadOnly Property RefreshScope As RefreshScopes
    ReadOnly Property RecreateDividersOrEverything As Boolean
    ReadOnly Property UsedSlideLayouts As PowerpointToolbox.TOCV3.Options.UsedLayouts
    ReadOnly Property TocController As PowerpointToolbox.TOCV3.TocController
    ReadOnly Property WithDoEvents As Boolean
End Interface
End Namespace
