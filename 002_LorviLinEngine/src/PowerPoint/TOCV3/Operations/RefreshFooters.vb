' Refreshes the footers of the presentation through FooterWrapper, passing it the shared
' presentation item and whether warnings may be shown. Its label is the localized "updating
' footers" message.
Imports LorviLin.Common

Namespace PowerPoint.TOCV3.Operations

Public Class RefreshFooters
    Implements IAgendaOperation

    Private ReadOnly _footerWrapper As PowerpointToolbox.TOCV3.FooterWrapper
    Private ReadOnly _presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem
    Private ReadOnly _displayWarningMessages As Boolean

    Public ReadOnly Property Label As String Implements IAgendaOperation.Label
        Get
            Return Language.Messages.PowerPoint.Toc.Refresh.UpdatingFooters
        End Get
    End Property

    Public Sub New(footerWrapper As PowerpointToolbox.TOCV3.FooterWrapper,
                   presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem,
                   displayWarningMessages As Boolean)
        Me._footerWrapper = footerWrapper
        Me._presentationAsTocItem = presentationAsTocItem
        Me._displayWarningMessages = displayWarningMessages
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher,
                       Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        ' All footer logic lives in FooterWrapper.UpdateFooters; this step only forwards its two
        ' stored values.
        _footerWrapper.UpdateFooters(_presentationAsTocItem, _displayWarningMessages)
    End Sub
End Class

End Namespace
