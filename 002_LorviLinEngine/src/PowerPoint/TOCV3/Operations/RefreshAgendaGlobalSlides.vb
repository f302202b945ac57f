' Refreshes the global agenda slides by delegating to the algorithm's shape DAL. It passes the
' algorithm's own slide DAL, the template shapes chosen for the agenda slide, and two flags fixed
' at construction. The label it reports is the localized "updating agenda slides" message.
Imports LorviLin.Common

Namespace PowerPoint.TOCV3.Operations

Public Class RefreshAgendaGlobalSlides
    Implements IAgendaOperation

    Private ReadOnly _algorithm As PowerpointToolbox.TOCV3.TOCalgorithm
    Private ReadOnly _shapesForAgendaSlide As Dictionary(Of String, PowerpointToolbox.TOCV3.TocTemplateShape)
    ''' <summary>
    ''' Set by the factory from context.RecreateDividersOrEverything.
    ''' </summary>
    Private ReadOnly _forceUpdateOrHardRefresh As Boolean
    Private ReadOnly _displayWarningMessages As Boolean

    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.UpdatingAgendaSlides
        End Get
    End Property

    Public Sub New(algorithm As PowerpointToolbox.TOCV3.TOCalgorithm,
                   shapesForAgendaSlide As Dictionary(Of String, PowerpointToolbox.TOCV3.TocTemplateShape),
                   forceUpdateOrHardRefresh As Boolean,
                   displayWarningMessages As Boolean)
        Me._algorithm = algorithm
        Me._shapesForAgendaSlide = shapesForAgendaSlide
        Me._forceUpdateOrHardRefresh = forceUpdateOrHardRefresh
        Me._displayWarningMessages = displayWarningMessages
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' Both DALs come from the same algorithm instance, so the shape DAL works against that
        ' algorithm's slide DAL. The final argument is always Nothing.
        _algorithm.CustomTocShapesDAL.RefreshGlobalTocSlides(_algorithm.CustomTocSlideDAL, _shapesForAgendaSlide, _forceUpdateOrHardRefresh, _displayWarningMessages, Nothing)
    End Sub
End Class

End Namespace
