' Hides or restores the text exports of a presentation, and shows a report of the links that could
' not be restored. SwitchVisibility unhides when the wrapper reports Hidden, and otherwise hides
' the links and tags the presentation. Unhide recovers the links and passes any recovery errors to
' HandleErrors. HandleErrors flattens the errors into one report row per original text export and
' opens the report window. It can first bring PowerPoint's window forward. Listeners are told
' through VisibilityMayHaveChanged after each switch or unhide.
Imports System.Windows.Threading
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.HideTextExports.Manager
Class HideTextExportsManager
    Implements IHideTextExportsManager

    Public Event VisibilityMayHaveChanged As IHideTextExportsManager.VisibilityMayHaveChangedEventHandler Implements IHideTextExportsManager.VisibilityMayHaveChanged

    Public Sub SwitchVisibility(presentationWrapper As ImportExcel.HideTextExports.PresentationWrapper) Implements IHideTextExportsManager.SwitchVisibility

        ' Every value other than Hidden leads to hiding.
        Select Case presentationWrapper.LinksVisibility()
            Case TextExportsVisibility.Hidden
                Unhide(presentationWrapper)
            Case Else
                presentationWrapper.HideLinksAndTagPresentation()
        End Select
        ' Raised whichever branch ran. On the unhide branch, listeners get the event twice,
        ' because Unhide raises it as well.
        RaiseEvent VisibilityMayHaveChanged()
    End Sub

    Public Sub Unhide(presentationWrapper As ImportExcel.HideTextExports.PresentationWrapper,
                      Optional powerPointMayBeInBackground As Boolean = False) Implements IHideTextExportsManager.Unhide
        Dim errors As IEnumerable(Of ImportExcel.HideTextExports.IHyperlinkRecoveryError) = presentationWrapper.RecoverLinksAndRemovePresentationTag()
        HandleErrors(presentationWrapper, errors, powerPointMayBeInBackground)
        RaiseEvent VisibilityMayHaveChanged()
    End Sub

    Private Sub HandleErrors(presentationWrapper As ImportExcel.HideTextExports.PresentationWrapper,
                             errors As IEnumerable(Of ImportExcel.HideTextExports.IHyperlinkRecoveryError),
                             powerPointMayBeInBackground As Boolean)
        ' The sequence is read into a list once, so it is enumerated a single time. With no
        ' errors, the method returns before it changes any window or shows a report.
        Dim errorList = errors.ToList()
        If Not errorList.Any Then
            Exit Sub
        End If

        ' PowerPoint is brought forward only when there is something to report.
        If powerPointMayBeInBackground Then
            SetPowerpointToForeground(presentationWrapper)
        End If
        Dim brokenLinksReport As New List(Of ImportExcel.HideTextExports.BrokenTextExportViewModel)()
        ' Two errors, one covering three text exports and one covering a single export, produce
        ' four rows. Each row carries its own error's message.
        For Each recoveryError In errorList
            Dim originalContents = recoveryError.GetOriginalContents()
            Dim errorMessage = recoveryError.GetErrorMessage()
            For Each textExport In originalContents
                brokenLinksReport.Add(New ImportExcel.HideTextExports.BrokenTextExportViewModel(errorMessage, textExport))
            Next
        Next

        ShowReportForm(brokenLinksReport)
    End Sub

    Private Sub SetPowerpointToForeground(presentationWrapper As ImportExcel.HideTextExports.PresentationWrapper)
        Dim application = presentationWrapper.UnWrap().Application
        Dim currentWindowCaption = application.Caption
        ' Minimises the application, then maximises each document window whose caption equals the
        ' application caption read just before.
        application.WindowState = Microsoft.Office.Interop.PowerPoint.PpWindowState.ppWindowMinimized
        For Each otherWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow In application.Windows
            If otherWindow.Caption = currentWindowCaption Then
                otherWindow.WindowState = Microsoft.Office.Interop.PowerPoint.PpWindowState.ppWindowMaximized
            End If
        Next
    End Sub

    Private Shared Sub ShowReportForm(brokenLinksReport As List(Of ImportExcel.HideTextExports.BrokenTextExportViewModel))
        Dim brokenTextExportsViewModel As ImportExcel.HideTextExports.BrokenTextExportsViewModel = New ImportExcel.HideTextExports.BrokenTextExportsViewModel(brokenLinksReport)
        Dim brokenLinksWindow As ImportExcel.HideTextExports.BrokenTextExportsWindow = New ImportExcel.HideTextExports.BrokenTextExportsWindow(brokenTextExportsViewModel)
        brokenLinksWindow.SaferShowDialogWithOwner(Nothing)
    End Sub
End Class
End Namespace
