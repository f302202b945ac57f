' Breaks every external Excel link and every OLE link in a workbook. LinkSources is queried once
' for each kind, and the combined array lengths size the manual progress updater. Excel links are
' then broken first and OLE links second, with success, failure and progress recorded for each
' link.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare.PrepareWaitFormUpdater

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
  Friend Class RemoveAllLinksPrepareAction
          Inherits PrepareAction(Of Workbook)
    Private Const ActionType As PrepareActionType = PrepareActionType.RemoveAllLinks

    Private ReadOnly _report As New SimplePrepareReport(Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAllLinksSuccess, Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAllLinksFailure, Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAllLinksSuccessPlural, Messages.instance.Excel.Modeling.Clean.CleanReport.RemoveAllLinksFailurePlural)
    Private _prepareWaitFormUpdater As ManualPrepareWaitFormUpdater

    Friend Overrides ReadOnly Property CheckRange As Boolean
    Friend Overrides ReadOnly Property Description As String


    Public Sub New()
      _checkrange = False
      _description = Messages.instance.Excel.Modeling.Clean.CleanAction.RemoveAllLinksDescription
    End Sub

    Protected Overrides Sub Prepare(ByVal workbook As Workbook)
      Dim allExcelLinks As Object = workbook.LinkSources(XlLink.xlExcelLinks)
      Dim allOleLinks As Object = workbook.LinkSources(XlLink.xlOLELinks)

      Dim n As Integer
      ' A Nothing result for a kind adds nothing to the total, so a workbook with no links of
      ' either kind gives n = 0.
      If allExcelLinks IsNot Nothing Then
        n += CInt(allExcelLinks.Length)
      End If
      If allOleLinks IsNot Nothing Then
        n += CInt(allOleLinks.Length)
      End If

      _prepareWaitFormUpdater = New ManualPrepareWaitFormUpdater(_report, n, PrepareActionType.RemoveAllLinks)

      BreakAllLinks(workbook, allExcelLinks, XlLink.xlExcelLinks)
      BreakAllLinks(workbook, allOleLinks, XlLink.xlOLELinks)
    End Sub

    ''' <summary>
    ''' The XlLink value is cast to XlLinkType for BreakLink. Each failure is logged and counted
    ''' without ending the loop, and progress advances after every link whatever the outcome.
    ''' </summary>
    Private Sub BreakAllLinks(workbook As Workbook, links As Object, linkType As XlLink)
      If links Is Nothing Then Return

      For Each s As String In DirectCast(links, IEnumerable(Of String))
        Try
          workbook.BreakLink(s, CType(linkType, XlLinkType))
          _report.Success += 1
        Catch x As Exception
          Log.Error("couldn't delete link", x)
          _report.Failed += 1
          _prepareWaitFormUpdater.Fail()
        End Try
        _prepareWaitFormUpdater.IncrementProgress()
      Next
    End Sub
  End Class
End Namespace
