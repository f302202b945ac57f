' Takes the outcome of opening a link's source and shows that link as an issue in the Excel link
' manager of the active presentation. This happens only for the outcomes listed in
' IssueIsHandledByExcelLinkManager, and only when a presentation is active. A LinkInformation is
' built from the link and the number of sources found. If no manager is open for the presentation,
' one is opened through OpenExcelLinkManagerCommand with that single update and the issue view
' active. Otherwise the open manager navigates to its resolve view.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Extensions
Namespace ExcelExport.ExcelLinkManager
    ''' <summary>
    ''' Handles an <see cref="OpenSourceFileResult"/> result and decides or not to display the excel link manager toast
    ''' or to automatically open an issue view.
    ''' </summary>
    Public Class GoToSourceIssueDisplayer

        Public Sub New(openExcelLinkManagerCommand As OpenExcelLinkManagerCommand,
                       openedExcelLinkManagers As OpenedExcelLinkManagers,
                       application As MsPowerPoint.Application)
            Me._openExcelLinkManagerCommand = openExcelLinkManagerCommand
            Me._openedExcelLinkManagers = openedExcelLinkManagers
            Me._application = application
        End Sub

        Private ReadOnly _application As MsPowerPoint.Application
        Private ReadOnly _openExcelLinkManagerCommand As OpenExcelLinkManagerCommand
        Private ReadOnly _openedExcelLinkManagers As OpenedExcelLinkManagers

        Public Sub Handle(link As ILorviLinLink, nbSourceFound As Integer, openResult As OpenSourceFileResult)
            If Not IssueIsHandledByExcelLinkManager(openResult) Then Return

            Dim pptPresentation As MsPowerPoint.Presentation = Me._application.TryGetActivePresentation()
            If pptPresentation Is Nothing Then Return

            ' This is Nothing when no manager is open for this presentation, and that case opens a
            ' new one below.
            Dim excelLinkManager As ExcelLinkManagerViewModel = Me._openedExcelLinkManagers.TryGetExcelLinkManagerAssociatedTo(pptPresentation)
            ' The update carries no candidate sources. A count of zero means NoSource,
            ' and any other count, including one, means MultipleSourcesConflict.
            Dim linkUpdate As LinkInformation = New LinkInformation(link.ExportedData.ID,
                                                                    link,
                                                                    New ObjectModel.ReadOnlyCollection(Of SourceInfo)(New List(Of SourceInfo)()),
                                                                    If(nbSourceFound = 0, UpdateResult.NoSource, UpdateResult.MultipleSourcesConflict),
                                                                    ImportExcel.Source.SourceAvailability.SourceAvailabilityType.Available)

            If excelLinkManager Is Nothing Then
                ' Yield makes a one-element sequence, so the new manager starts with only this
                ' link's update.
                Me._openExcelLinkManagerCommand.ExecuteWithoutEngine(Function(excelLinkManagerBuilder) excelLinkManagerBuilder.WithExistingUpdates(linkUpdate.Yield().ToList()).
                                                                                                                             WithIssueViewActive())
                Return
            End If
            ' The returned task is not awaited here, so Handle can return before the navigation
            ' finishes.
            excelLinkManager.NavigateToResolveView(linkUpdate).FireAndForget(Nothing)
        End Sub

        Private Function IssueIsHandledByExcelLinkManager(openResult As OpenSourceFileResult) As Boolean
            ' Any result not in this list makes Handle return without showing anything. The enum's
            ' zero value is listed by its number.
            Dim expectedResults As New List(Of OpenSourceFileResult) From {
                        CType(0, OpenSourceFileResult),
                        OpenSourceFileResult.Success,
                        OpenSourceFileResult.AlreadyOpened,
                        OpenSourceFileResult.Failed,
                        OpenSourceFileResult.AnotherSourceOpened,
                        OpenSourceFileResult.PwdProtected,
                        OpenSourceFileResult.SourceNeverSaved,
                        OpenSourceFileResult.FileDoesntExist
                    }

            Dim resultIsHandled = expectedResults.Contains(openResult)
            Return resultIsHandled
        End Function
    End Class
End Namespace
