' Turns off AutoSave on the Excel source workbooks and on the link destinations while a large
' update runs, then turns it back on. The caller builds it with the links and their possible
' sources, calls Disable, and later disposes it. Disable records each item it switched off, and
' Dispose restores only those items, so anything that already had AutoSave off stays off. Both
' steps log and swallow exceptions rather than stop the update.
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ImportExcel.LorviLinLink
    Public Class AutoSaveDisabler
        Implements IDisposable
        Private ReadOnly _links As List(Of LorviLinLinkBase)
        Private ReadOnly _potentialSources As List(Of List(Of IImportSource))
        Private ReadOnly _onlyUpdateState As Boolean
        Private ReadOnly _workbooksToReEnable As New List(Of MsExcel.Workbook)
        Private ReadOnly _linksToReEnable As New List(Of LorviLinLinkBase)

        Public Sub New(links As List(Of LorviLinLinkBase), potentialSources As List(Of List(Of IImportSource)), onlyUpdateState As Boolean)
            _links = links
            _potentialSources = potentialSources
            _onlyUpdateState = onlyUpdateState
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                ResetWorkbooks()
                ResetPresentationsOrDocuments()
            Catch e As Exception
                Common.Logging.Log.Error("Caught an exception when trying to reset AutoSave", e)
            End Try
        End Sub

        Public Sub Disable()
            Try
                If NoNeedToDisableAutosave() Then
                    Exit Sub
                End If
                DisableWorkbooks()
                DisablePresentationsOrDocuments()
            Catch e As Exception
                Common.Logging.Log.Warning("Caught an exception when trying to turn off AutoSave", e)
            End Try
        End Sub

        Private Sub ResetPresentationsOrDocuments()
            For Each link In _linksToReEnable
                link.DestinationHasAutoSaveOn = True
            Next
        End Sub

        Private Sub ResetWorkbooks()
            For Each workbook In _workbooksToReEnable
                workbook.SafeSetAutoSave(True)
            Next
        End Sub

        Private Sub DisablePresentationsOrDocuments()
            For Each currentLink In _links
                If currentLink.DestinationHasAutoSaveOn Then
                    currentLink.DestinationHasAutoSaveOn = False
                    _linksToReEnable.Add(currentLink)
                End If
            Next
        End Sub

        Private Sub DisableWorkbooks()
            Dim workbooks = GetWorkbooks()
            For Each workbook In workbooks
                If workbook.SafeGetAutoSave Then
                    workbook.SafeSetAutoSave(False)
                    ' Each workbook is recorded right after it is switched off, so if a later one
                    ' throws, Dispose still restores the ones already changed.
                    _workbooksToReEnable.Add(workbook)
                End If
            Next
        End Sub

        Private Function GetWorkbooks() As IEnumerable(Of MsExcel.Workbook)
            ' Flattens every source list into its workbooks and removes duplicates, so a workbook
            ' shared by several sources is checked and recorded once.
            Return _potentialSources.SelectMany(Function(sources) sources.Select(Function(source) source.Wb)).Distinct
        End Function

        Private Function NoNeedToDisableAutosave() As Boolean
            ' Disabling goes ahead only for a full update of more than 100 links on Office major
            ' version 16 or later. For example, 150 links with onlyUpdateState False on version 16
            ' proceeds, while exactly 100 links or a state-only pass returns early and leaves both
            ' lists empty.
            Return Not (Not _onlyUpdateState AndAlso _links.Count > 100) OrElse OfficeVersionHelper.GetMajorVersionNumber() < 16
        End Function
    End Class
End Namespace
