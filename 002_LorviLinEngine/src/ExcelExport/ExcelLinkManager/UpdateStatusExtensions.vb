Imports System.Runtime.CompilerServices
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager
    ''' <summary>
    ''' What the link manager shows and allows for each update status of a link.
    ''' </summary>
    Public Module UpdateStatusExtensions

        ''' <summary>Every status but NotUpdated and SuccessfullyUpdated names an issue.</summary>
        <Extension>
        Public Function IsIssue(status As LinkWithAssociatedSlide.UpdateStatus) As Boolean
            Return status <> LinkWithAssociatedSlide.UpdateStatus.NotUpdated AndAlso
                   status <> LinkWithAssociatedSlide.UpdateStatus.SuccessfullyUpdated
        End Function

        ''' <summary>
        ''' The issues the manager itself resolves, by choosing the source among several or updating
        ''' from the older workbook; the others need a change in Excel first.
        ''' </summary>
        <Extension>
        Public Function CanBeFixed(status As LinkWithAssociatedSlide.UpdateStatus) As Boolean
            Return status = LinkWithAssociatedSlide.UpdateStatus.MultipleSourcesIssue OrElse
                   status = LinkWithAssociatedSlide.UpdateStatus.OutdatedDataIssue
        End Function

        <Extension>
        Public Function Name(status As LinkWithAssociatedSlide.UpdateStatus) As String
            Select Case status
                Case LinkWithAssociatedSlide.UpdateStatus.NoSourcesIssue
                    Return ExcelCommonMessages.ExcelLinkManager.NoSources
                Case LinkWithAssociatedSlide.UpdateStatus.MultipleSourcesIssue
                    Return ExcelCommonMessages.ExcelLinkManager.MultipleSources
                Case LinkWithAssociatedSlide.UpdateStatus.OutdatedDataIssue
                    Return ExcelCommonMessages.ExcelLinkManager.OutdatedData
                Case LinkWithAssociatedSlide.UpdateStatus.SourceSheetIsProtected
                    Return ExcelCommonMessages.ExcelLinkManager.SourceSheetIsProtected
                Case LinkWithAssociatedSlide.UpdateStatus.SourceWorkbookIsReadOnly
                    Return ExcelCommonMessages.ExcelLinkManager.SourceWorkbookIsMarkedAsFinal
                Case LinkWithAssociatedSlide.UpdateStatus.SourceIsHidden
                    Return ExcelCommonMessages.ExcelLinkManager.SourceIsHidden
                Case LinkWithAssociatedSlide.UpdateStatus.SourceChartIsGrouped
                    Return ExcelCommonMessages.ExcelLinkManager.SourceInGroupedShape
                Case Else
                    Return status.ToString()
            End Select
        End Function

        <Extension>
        Public Function Description(status As LinkWithAssociatedSlide.UpdateStatus) As String
            Select Case status
                Case LinkWithAssociatedSlide.UpdateStatus.NoSourcesIssue
                    Return ExcelCommonMessages.ExcelLinkManager.NoSourcesDescription
                Case LinkWithAssociatedSlide.UpdateStatus.MultipleSourcesIssue
                    Return ExcelCommonMessages.ExcelLinkManager.MultipleSourcesDescription
                Case LinkWithAssociatedSlide.UpdateStatus.OutdatedDataIssue
                    Return ExcelCommonMessages.ExcelLinkManager.OutdatedDataDescription
                Case LinkWithAssociatedSlide.UpdateStatus.SourceSheetIsProtected
                    Return ExcelCommonMessages.ExcelLinkManager.SourceSheetIsProtectedDescription
                Case LinkWithAssociatedSlide.UpdateStatus.SourceWorkbookIsReadOnly
                    Return ExcelCommonMessages.ExcelLinkManager.SourceWorkbookIsMarkedAsFinalDescription
                Case LinkWithAssociatedSlide.UpdateStatus.SourceIsHidden
                    Return ExcelCommonMessages.ExcelLinkManager.SourceIsHiddenDescription
                Case LinkWithAssociatedSlide.UpdateStatus.SourceChartIsGrouped
                    Return ExcelCommonMessages.ExcelLinkManager.SourceChartIsGroupedDescription
                Case Else
                    Return String.Empty
            End Select
        End Function
    End Module
End Namespace
