' Bundles everything an agenda operation needs for one refresh run: the presentation's TOC item,
' algorithm, shapes, footer wrapper, reminder migrator, scope, used layouts and controller. Stored
' values are fixed at construction. Two flags are derived on each read, from RefreshScope and from
' the controller's current state.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options

Namespace PowerPoint.TOCV3.Refresh

    Public Class OperationContext
        Implements IOperationContext

        Public ReadOnly Property PresentationAsTocItem As IPresentationAsTocItem Implements IOperationContext.PresentationAsTocItem
        Public ReadOnly Property Algorithm As TOCalgorithm Implements IOperationContext.Algorithm
        Public ReadOnly Property TocShapes As TocShapes Implements IOperationContext.TocShapes
        Public ReadOnly Property RemindersMigrator As RemindersMigrator Implements IOperationContext.RemindersMigrator
        Public ReadOnly Property DisplayWarningMessages As Boolean Implements IOperationContext.DisplayWarningMessages
        Public ReadOnly Property FooterWrapper As FooterWrapper Implements IOperationContext.FooterWrapper
        Public ReadOnly Property RefreshScope As RefreshScopes Implements IOperationContext.RefreshScope
        ''' <summary>
        ''' True for the two recreate scopes; for example, RefreshThumbnailsOnly gives False.
        ''' </summary>
        Public ReadOnly Property RecreateDividersOrEverything As Boolean Implements IOperationContext.RecreateDividersOrEverything
            Get
                Return RefreshScope = RefreshScopes.RecreateEverything OrElse
                    RefreshScope = RefreshScopes.RecreateDividers
            End Get
        End Property
        Public ReadOnly Property UsedSlideLayouts As UsedLayouts Implements IOperationContext.UsedSlideLayouts
        Public ReadOnly Property TocController As TocController Implements IOperationContext.TocController
        ''' <summary>
        ''' Read live from the controller on every access, so changing TemporarilyIgnoreDoEvents
        ''' mid-run changes the answer for later operations. A Nothing controller makes this
        ''' property throw.
        ''' </summary>
        Public ReadOnly Property WithDoEvents As Boolean Implements IOperationContext.WithDoEvents
            Get
                Return Not TocController.TemporarilyIgnoreDoEvents
            End Get
        End Property

        ''' <summary>
        ''' No argument is checked; the constructor only stores what it is given. Callers must pass
        ''' a TocController whenever WithDoEvents will be read.
        ''' </summary>
        Public Sub New(
            presentationAsTocItem As IPresentationAsTocItem,
            algorithm As TOCalgorithm,
            tocShapes As TocShapes,
            footerWrapper As FooterWrapper,
            displayWarningMessages As Boolean,
            remindersMigrator As RemindersMigrator,
            refreshScope As RefreshScopes,
            usedSlideLayouts As UsedLayouts,
            tocController As TocController
        )
            Me.PresentationAsTocItem = presentationAsTocItem
            Me.Algorithm = algorithm
            Me.TocShapes = tocShapes
            Me.FooterWrapper = footerWrapper
            Me.DisplayWarningMessages = displayWarningMessages
            Me.RemindersMigrator = remindersMigrator
            Me.RefreshScope = refreshScope
            Me.UsedSlideLayouts = usedSlideLayouts
            Me.TocController = tocController
        End Sub
    End Class
End Namespace
