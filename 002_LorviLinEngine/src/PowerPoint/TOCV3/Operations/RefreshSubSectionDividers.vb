' Refreshes the subsection divider slides through the algorithm's shape DAL. It mirrors the
' section divider step but uses the subsection template shapes and its own localized label. The
' flags and the statusDisplay are forwarded in the same order.
Imports LorviLin.Common

Namespace PowerPoint.TOCV3.Operations
Public Class RefreshSubSectionDividers
    Implements IAgendaOperation

    Private ReadOnly _algorithm As PowerpointToolbox.TOCV3.TOCalgorithm
    Private ReadOnly _shapesForSubSectionDivider As Dictionary(Of String, PowerpointToolbox.TOCV3.TocTemplateShape)
    ''' <summary>
    ''' Set by the factory from context.RecreateDividersOrEverything.
    ''' </summary>
    Private ReadOnly _forceUpdateOrHardRefresh As Boolean
    Private ReadOnly _displayWarningMessages As Boolean

    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.UpdateSubsectionSlides
        End Get
    End Property

    Public Sub New(algorithm As PowerpointToolbox.TOCV3.TOCalgorithm,
                   shapesForSubSectionDivider As Dictionary(Of String, PowerpointToolbox.TOCV3.TocTemplateShape),
                   forceUpdateOrHardRefresh As Boolean,
                   displayWarningMessages As Boolean)

        Me._algorithm = algorithm
        Me._shapesForSubSectionDivider = shapesForSubSectionDivider
        Me._forceUpdateOrHardRefresh = forceUpdateOrHardRefresh
        Me._displayWarningMessages = displayWarningMessages
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' statusDisplay is passed through as received and may be Nothing.
        _algorithm.CustomTocShapesDAL.RefreshSubSectionDividers(_shapesForSubSectionDivider, statusDisplay, _forceUpdateOrHardRefresh, _displayWarningMessages)
    End Sub
End Class
End Namespace
