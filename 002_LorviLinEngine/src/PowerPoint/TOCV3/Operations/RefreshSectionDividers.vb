' Refreshes the section divider slides by passing the template shapes for section dividers to the
' algorithm's shape DAL. It also passes the caller's statusDisplay and two flags captured when the
' factory built it.
Imports LorviLin.Common

Namespace PowerPoint.TOCV3.Operations

Public Class RefreshSectionDividers
    Implements IAgendaOperation

    Private ReadOnly _algorithm As PowerpointToolbox.TOCV3.TOCalgorithm
    Private ReadOnly _shapesForSectionDivider As Dictionary(Of String, PowerpointToolbox.TOCV3.TocTemplateShape)
    ''' <summary>
    ''' Set by the factory from context.RecreateDividersOrEverything.
    ''' </summary>
    Private ReadOnly _forceUpdateOrHardRefresh As Boolean
    Private ReadOnly _displayWarningMessages As Boolean

    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.UpdatingSectionSlides
        End Get
    End Property

    Public Sub New(algorithm As PowerpointToolbox.TOCV3.TOCalgorithm,
                   shapesForSectionDivider As Dictionary(Of String, PowerpointToolbox.TOCV3.TocTemplateShape),
                   forceUpdateOrHardRefresh As Boolean,
                   displayWarningMessages As Boolean)
        Me._algorithm = algorithm
        Me._shapesForSectionDivider = shapesForSectionDivider
        Me._forceUpdateOrHardRefresh = forceUpdateOrHardRefresh
        Me._displayWarningMessages = displayWarningMessages
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' Unlike the global agenda refresh, this call forwards statusDisplay, which may be Nothing
        ' when Execute is called without it.
        _algorithm.CustomTocShapesDAL.RefreshSectionDividers(_shapesForSectionDivider, statusDisplay, _forceUpdateOrHardRefresh, _displayWarningMessages)
    End Sub
End Class

End Namespace
