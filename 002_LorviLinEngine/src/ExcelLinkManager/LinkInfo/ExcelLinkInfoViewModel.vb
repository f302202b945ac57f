' Builds the data shown in a link-information window from a link's stored source information, and
' handles the window's three commands. The constructor wraps the link, fills its potential
' sources, and copies the source path, sheet, user, formatted date and two flags into read-only
' properties. Opening the workbook hands GoToUniqueSource to the wrapper as a callback. That
' callback refreshes the candidate sources and navigates only when exactly one matches.
' SourceDisplayer is used without a null check, so it must be assigned before closing or
' navigation; the window constructor does this. Dispose releases the wrapper's objects.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Namespace ExcelLinkManager.LinkInfo
''' <summary>
''' A view model displaying affected shape Information
''' </summary>
Friend Class ExcelLinkInfoViewModel : Inherits NotifyPropertyChangedBase : Implements IDisposable

    Private ReadOnly _linkWrapper As LorviLinLinkWrapper
    Public Property SourceDisplayer As SourceDisplayer

#Region "Properties"
    Public ReadOnly Property LastUpdateSourcePath As String
    Public ReadOnly Property LastUpdateWorksheetName As String
    Public ReadOnly Property LastUpdateUser As String
    Public ReadOnly Property LastUpdateDate As String
    Public ReadOnly Property PreserveInitialVisibility As Boolean
    Public ReadOnly Property PreserveWidth As Boolean
    Public ReadOnly Property LastUpdateSourceToolTip As String
        Get
            Return String.Format(Messages.SourceFinderWindow.OpenTooltip, LastUpdateSourcePath)
        End Get
    End Property

    Public Property OpenWorkbookCommand As ICommand = New ActionCommand(AddressOf OpenWorkbook, True, "Link Information - Open workbook")
    Public Property CopySourcePathCommand As ICommand = New ActionCommand(AddressOf CopySourcePath, True, "Link Information - Copy source path")
    Public Property OnWindowClosingCommand As ICommand = New ActionCommand(AddressOf OnWindowClosing, True, "Link Information - Closing window")

#End Region

    Friend Sub New(link As LorviLinLinkBase)
        _linkWrapper = New LorviLinLinkWrapper(link)
        _linkWrapper.FillPotentialSources()
        Dim linkStoredInformation = link.StoredSourceInformation
        _LastUpdateSourcePath = linkStoredInformation.SourceWbPath
        _LastUpdateWorksheetName = linkStoredInformation.SheetId
        _LastUpdateUser = linkStoredInformation.UserName
        ' The stored export date is a string. It is parsed, shifted to local time and formatted
        ' with the dotted date-time pattern for display.
        _LastUpdateDate = ExportID.GetTimeFromString(linkStoredInformation.Id.StrLastExportDate).ToLocalTime().ToString(UiMessages.DateTimeMessages.DottedDateTimeFormat)
        ' Visibility counts as preserved only when a hidden-range GUID is stored; a null or empty
        ' GUID gives False.
        _PreserveInitialVisibility = Not String.IsNullOrEmpty(linkStoredInformation.HiddenRangeGuid)
        ' Width is preserved unless the link is flagged not to resize on update.
        _PreserveWidth = Not linkStoredInformation.NoResizeOnUpdate

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _linkWrapper.CleanObjects()
    End Sub

    Private Sub OpenWorkbook()
        ' The wrapper receives GoToUniqueSource as a callback instead of navigating itself.
        _linkWrapper.OpenWorkbook(AddressOf GoToUniqueSource)
    End Sub

    Private Sub CopySourcePath()
        WindowsAPI.ClipboardAPI.ClipboardWrapper.SetDataObject(LastUpdateSourcePath)
    End Sub

    Private Sub OnWindowClosing()
        SourceDisplayer.ResetDisplay()
    End Sub

    Private Sub GoToUniqueSource()
        ' Sources are filled again because opening the workbook can change which sources now
        ' match.
        _linkWrapper.FillPotentialSources()
        ' Zero matches shows a message naming the workbook, and one match navigates to it. With
        ' two or more, the case is ambiguous and nothing happens.
        Select Case _linkWrapper.PotentialSources.Count
            Case 0
                Dim message As String = String.Format(Messages.Instance.ExcelWordPptLink.SourceNotFoundInLastFile, _linkWrapper.SourceWorkbookFriendlyName)
                UserDialog.ImpossibleActionMessage(message)
            Case 1
                [GoTo](_linkWrapper.PotentialSources(0))
            Case Else
        End Select
    End Sub

    Private Sub [GoTo](source As IImportSource)
        Dim sourceApp As Microsoft.Office.Interop.Excel.Application
        ' Reading the workbook's Application fails when the workbook is no longer reachable.
        Try
            sourceApp = source.Wb.Application
        Catch
            ' Recovery throws ExcelMissing if no Excel instance is found. Otherwise it checks the
            ' application and refreshes the sources, but still ends by throwing WorkbookWasClosed.
            ' Errors from the recovery itself are rethrown unchanged.
            Try
                If Tools.ExcelAppFinder.GetExcelObjects.Count = 0 Then Throw New Exceptions.ErrorMessageException(Messages.Instance.Excel.ExcelMissing)
                Dim app As Microsoft.Office.Interop.Excel.Application = ExcelToolbox.Helpers.ExcelHelper.GetApplication()
                SourceFileOpener.CheckIfExcelAvailable(app, False)
                _linkWrapper.FillPotentialSources()
            Catch
                Throw
            End Try
            Throw New Exceptions.ErrorMessageException(Messages.Instance.ExcelWordPptLink.WorkbookWasClosed)
        End Try
        ' The source is first made as visible as possible: sheet, range (after asking the user)
        ' and drawing objects.
        SourceFileOpener.CheckIfExcelAvailable(source.Wb.Application, True)
        source.MakeWorkSheetVisibleIfNeeded(True)
        source.AskToMakeRangeVisibleIfNeeded()
        source.EnableDrawingObjectsDisplayIfNeeded()
        ' A range that is still fully hidden cannot be shown, so navigation stops here.
        If source.IsRangeTotallyHidden Then Exit Sub
        ' Window splitting and activation are skipped for hidden worksheets, and any failure in
        ' them is swallowed.
        Try
            If Not source.IsInHiddenWorksheet Then
                SourceDisplayer.SplitWindowBetweenSourceAppAndActiveForm(source)
                source.Activate()
            End If
        Catch
        End Try
    End Sub
End Class
End Namespace
