' Backs a window that lists the candidate Excel sources of one link and lets the user show one,
' update the link from it, or permanently reassign the link to it. The constructor copies the
' link's stored source information into read-only properties, asks the link wrapper to search for
' sources, and builds one entry per source plus one file entry per workbook name. Events raised by
' the source entries come back to DisplaySource, Update and ForceLinkAndUpdate, and a successful
' update raises Close so the window shuts. SourceDisplayer must be set before any source is shown,
' which the window constructor does, and Dispose releases the wrapper's objects.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI

Namespace ImportExcel

Friend Class SourceFinderViewModel
    Inherits NotifyPropertyChangedBase
    Implements IDisposable

    ''' <summary>
    ''' Shared by every command; it holds the found sources, performs updates and forced links, and
    ''' is cleaned up in Dispose.
    ''' </summary>
    Private ReadOnly _linkWrapper As LorviLinLinkWrapper
    Private _isSourceOutdated As Boolean
    ''' <summary>
    ''' Stays Nothing unless the engine runs in PowerPoint or Word.
    ''' </summary>
    Private _noSourceAvailableImageColor As String

    Public Property SourceDisplayer As SourceDisplayer
    Public ReadOnly Property PreserveInitialVisibility As Boolean
    Public ReadOnly Property PreserveWidth As Boolean
    Public ReadOnly Property LastUpdateSourcePath As String
    Public ReadOnly Property LastUpdateUser As String
    Public ReadOnly Property LastUpdateDate As String
    Public ReadOnly Property PotentialSourceViewModels As ObservableCollection(Of PotentialSourceViewModelBase)


    Private _hasPotentialSources As Boolean

    Public Property HasPotentialSources As Boolean
        Get
            Return _hasPotentialSources
        End Get
        Private Set(value As Boolean)
            ' Skips the change notification when the value is unchanged, so bindings only refresh
            ' on a real change.
            If _hasPotentialSources = value Then
                Exit Property
            End If
            _hasPotentialSources = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' The Word check runs after the PowerPoint check, so Word's colour wins if both flags are
    ''' true. With neither flag set, the previous value is returned, which is Nothing at first.
    ''' </summary>
    Public ReadOnly Property NoSourceAvailableImageColor As String
        Get
            If Engine.IsPowerPoint Then
                _noSourceAvailableImageColor = "#FFFBC0AE"
            End If
            If Engine.IsWord Then
                _noSourceAvailableImageColor = "#FFB3D4F6"
            End If
            Return _noSourceAvailableImageColor
        End Get
    End Property

    Public Property IsSourceOutdated As Boolean
        Get
            Return _isSourceOutdated
        End Get
        Private Set(value As Boolean)
            If _isSourceOutdated = value Then
                Return
            End If

            _isSourceOutdated = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public ReadOnly Property LastUpdateSourceToolTip As String
        Get
            Return String.Format(Messages.SourceFinderWindow.OpenTooltip, LastUpdateSourcePath)
        End Get
    End Property

#Region "Commands"

    Public Property RefreshCommand As ICommand
    Public Property OpenWorkbookCommand As ICommand
    Public Property OnWindowClosingCommand As ICommand
    Public Property CloseCommand As ICommand
    Public Property CopySourcePathCommand As ICommand

#End Region

#Region "Events"

    Public Event Close As EventHandler

#End Region

    ''' <summary>
    ''' The stored-source fields are read once here and are not refreshed when the source list is
    ''' rebuilt later.
    ''' </summary>
    Friend Sub New(link As LorviLinLinkBase)
        RefreshCommand = New ActionCommand(AddressOf RefreshButton_click, True, "Refresh Excel import sources")
        OpenWorkbookCommand = New ActionCommand(AddressOf OpenWorkbook, True, "Open Workbook")
        OnWindowClosingCommand = New ActionCommand(AddressOf OnWindowClosing, True, "Link Information OnWindowClosing")
        CloseCommand = New ActionCommand(AddressOf SendClose, True, "Link Information Close")
        CopySourcePathCommand = New ActionCommand(AddressOf CopySourcePath, True, "Link Information copy source path")

        _linkWrapper = New LorviLinLinkWrapper(link)

        With link.StoredSourceInformation
            ' A non-empty hidden-range GUID means the range started hidden; PreserveWidth is the
            ' inverse of the NoResizeOnUpdate flag.
            _PreserveInitialVisibility = Not String.IsNullOrEmpty(.HiddenRangeGuid)
            _PreserveWidth = Not .NoResizeOnUpdate
            _LastUpdateSourcePath = .SourceWbPath
            _LastUpdateUser = .UserName
            ' The last export date is parsed from the export id string and converted to local
            ' display time.
            _LastUpdateDate = ExportID.GetTimeFromString(.Id.StrLastExportDate).ToLocalDisplayableTime()
        End With
        ' The collection must exist before FillPotentialSources, which clears and refills it.
        _PotentialSourceViewModels = New ObservableCollection(Of PotentialSourceViewModelBase)
        FillPotentialSources()
    End Sub

    Private Sub FillPotentialSources()
        _linkWrapper.FillPotentialSources()

        FillPotentialSourceViewModels()
    End Sub

    ''' <summary>
    ''' A file entry is added only for the first source of each workbook name. A later source of an
    ''' already listed workbook is appended at the end of the list, after any entries in between.
    ''' For example, three sources in two workbooks give two file entries and three source entries,
    ''' each built with multipleSources True.
    ''' </summary>
    Private Sub FillPotentialSourceViewModels()
        ClearPotentialSourceViewModels()

        Dim potentialSources = _linkWrapper.PotentialSources
        Dim multipleSources = potentialSources.Count > 1

        HasPotentialSources = (potentialSources.Count <> 0)

        For Each source As IImportSource In potentialSources
            If Not PotentialSourceViewModels.Any(Function(s) s.FileName = source.Wb.Name) Then
                PotentialSourceViewModels.Add(New PotentialSourceFileViewModel(source.Wb.Name))
            End If

            Dim viewModel = New PotentialSourceViewModel(source, multipleSources)
            PotentialSourceViewModels.Add(viewModel)
            AddHandlers(viewModel)
        Next
    End Sub

    ''' <summary>
    ''' Only non-file entries carry handlers. They are detached before clearing so that discarded
    ''' entries stop calling back into this view model.
    ''' </summary>
    Private Sub ClearPotentialSourceViewModels()
        For Each psvm As PotentialSourceViewModel In PotentialSourceViewModels.Where(Function(vm As PotentialSourceViewModelBase) Not vm.IsFile)
            RemoveHandlers(psvm)
        Next
        PotentialSourceViewModels.Clear()
    End Sub

    Private Sub AddHandlers(potentialSource As PotentialSourceViewModel)
        AddHandler potentialSource.DisplaySource, AddressOf DisplaySource
        AddHandler potentialSource.Update, AddressOf Update
        AddHandler potentialSource.UpdateAndPermanentlyAssign, AddressOf ForceLinkAndUpdate
        AddHandler potentialSource.PropertyChanged, AddressOf OnPotentialSourcePropertyChanged
    End Sub

    Private Sub RemoveHandlers(potentialSource As PotentialSourceViewModel)
        RemoveHandler potentialSource.DisplaySource, AddressOf DisplaySource
        RemoveHandler potentialSource.Update, AddressOf Update
        RemoveHandler potentialSource.UpdateAndPermanentlyAssign, AddressOf ForceLinkAndUpdate
        RemoveHandler potentialSource.PropertyChanged, AddressOf OnPotentialSourcePropertyChanged
    End Sub

    ''' <summary>
    ''' Refreshes only when at least one Excel instance is found; otherwise it reports that Excel is
    ''' missing and stops.
    ''' </summary>
    Private Sub RefreshButton_click()
        Dim lstApps As List(Of MsExcel.Application) = ExcelAppFinder.GetExcelObjects()
        If lstApps.Count = 0 Then
            UserDialog.ShowMsgBox(Messages.Instance.Excel.ExcelMissing,
                                  MsgBoxStyle.Question Or MsgBoxStyle.OkOnly Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Critical,
                                  Messages.Instance.Common.TitleActionImpossible)
            Exit Sub
        End If

        RefreshPotentialSources()
    End Sub

    ''' <summary>
    ''' Used by the refresh button and also while recovering from a closed workbook in
    ''' AssertWorkbookAndApplicationStillExist.
    ''' </summary>
    Private Sub RefreshPotentialSources()
        Dim application = ExcelHelper.GetApplication()
        SourceFileOpener.CheckIfExcelAvailable(application, False)
        FillPotentialSources()
    End Sub

    ''' <summary>
    ''' Errors go to the engine's exception handler instead of back to the entry that raised the
    ''' event.
    ''' </summary>
    Private Sub DisplaySource(sender As Object, e As EventArgs)
        Dim potentialSource = CType(sender, PotentialSourceViewModel)
        Try
            GoToSource(potentialSource.GetSource())
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Open Excel import source", True, Nothing)
        End Try
    End Sub

    Private Sub OpenWorkbook()
        _linkWrapper.OpenWorkbook(AddressOf HandleSourcesFromOpenedWorkbook)
    End Sub

    ''' <summary>
    ''' Callback run by the wrapper once a workbook has been opened. It refills the list, warns when
    ''' nothing was found, and jumps straight to the source when exactly one was found.
    ''' </summary>
    Private Sub HandleSourcesFromOpenedWorkbook()
        FillPotentialSources()
        CheckNoSources()
        GoToSourceIfOnlyOne()
    End Sub

    Private Sub CheckNoSources()
        If _linkWrapper.PotentialSources.Any Then
            Return
        End If

        UserDialog.ImpossibleActionMessage(String.Format(Messages.Instance.ExcelWordPptLink.SourceNotFoundInLastFile,
                                                         _linkWrapper.SourceWorkbookFriendlyName))
    End Sub

    Private Sub GoToSourceIfOnlyOne()
        If _linkWrapper.PotentialSources.Count <> 1 Then
            Return
        End If

        GoToSource(_linkWrapper.PotentialSources(0))
    End Sub

    ''' <summary>
    ''' Verifies the workbook still exists, checks Excel, makes the sheet visible, offers to unhide
    ''' the range and enables drawing objects. It stops if the range stays totally hidden. It splits
    ''' the screen and activates the source only outside hidden worksheets, and failures in that
    ''' last step are ignored.
    ''' </summary>
    Private Sub GoToSource(source As IImportSource)
        AssertWorkbookAndApplicationStillExist(source)

        SourceFileOpener.CheckIfExcelAvailable(source.Wb.Application, True)
        source.MakeWorkSheetVisibleIfNeeded(True)

        source.AskToMakeRangeVisibleIfNeeded()
        source.EnableDrawingObjectsDisplayIfNeeded()

        If source.IsRangeTotallyHidden Then
            Return
        End If

        Try
            If Not source.IsInHiddenWorksheet Then
                SourceDisplayer.SplitWindowBetweenSourceAppAndActiveForm(source)
                source.Activate()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reading source.Wb.Application is the probe: if it succeeds, the method returns. If it fails,
    ''' the list is refreshed, or Excel is reported missing. Either way the caller receives an
    ''' exception, so callers stop before using the source. If the refresh itself fails, the list is
    ''' emptied and that error is rethrown instead of WorkbookWasClosed.
    ''' </summary>
    Private Sub AssertWorkbookAndApplicationStillExist(source As IImportSource)
        Try
            Dim application As MsExcel.Application = source.Wb.Application
        Catch
            Try
                Dim lstApps As List(Of MsExcel.Application) = ExcelAppFinder.GetExcelObjects()
                If lstApps.Count = 0 Then
                    Throw New ErrorMessageException(Messages.Instance.Excel.ExcelMissing)
                End If

                RefreshPotentialSources()

            Catch
                ClearPotentialSourceViewModels()
                Throw
            End Try

            Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.WorkbookWasClosed)
        End Try
    End Sub

    ''' <summary>
    ''' Has no error handling of its own; UpdateFromSource catches and reports failures.
    ''' </summary>
    Private Sub Update(sender As Object, e As EventArgs)
        Dim potentialSource = CType(sender, PotentialSourceViewModel)
        Dim source = potentialSource.GetSource()
        UpdateFromSource(source)
    End Sub

    ''' <summary>
    ''' The window is closed only when the wrapper reports a successful update; failures leave it
    ''' open after reporting.
    ''' </summary>
    Private Sub UpdateFromSource(importSource As IImportSource)
        Try
            AssertWorkbookAndApplicationStillExist(importSource)
            If _linkWrapper.UpdateAndShowSuccessMessage(importSource) Then
                SendClose()
            End If
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Update Excel import from information window", True, Nothing)
        End Try
    End Sub

    Private Sub SendClose()
        RaiseEvent Close(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Undoes the screen split that GoToSource may have made.
    ''' </summary>
    Private Sub OnWindowClosing()
        SourceDisplayer.ResetDisplay()
    End Sub

    ''' <summary>
    ''' Only changes to IsMouseOver trigger the outdated check; other property changes are ignored.
    ''' </summary>
    Private Sub OnPotentialSourcePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = NameOf(PotentialSourceViewModel.IsMouseOver) Then
            CheckOutDatedSource()
        End If
    End Sub

    ''' <summary>
    ''' Searches all entries, file entries included, for the first one reporting focus; with none,
    ''' the warning is cleared.
    ''' </summary>
    Private Sub CheckOutDatedSource()
        Dim outdatedSource = PotentialSourceViewModels.FirstOrDefault(Function(source) source.HasFocus())

        If outdatedSource Is Nothing Then
            IsSourceOutdated = False
            Return
        End If

        CheckOutdated(outdatedSource.GetSource())
    End Sub

    ''' <summary>
    ''' A source counts as outdated when its last export time is earlier than the link's last export
    ''' date. For example, a source exported before the date stored on the link sets the flag to
    ''' True.
    ''' </summary>
    Private Sub CheckOutdated(source As IImportSource)
        IsSourceOutdated = source.LastExportTime < _linkWrapper.GetLastExportDate()
    End Sub

    ''' <summary>
    ''' The steps run in this order: verify the workbook, check Excel, confirm, force the link,
    ''' rebuild the list, recompute the outdated flag, then update. The update may close the window.
    ''' Cancelling the confirmation changes nothing.
    ''' </summary>
    Private Sub ForceLinkAndUpdate(sender As Object, e As EventArgs)
        Try
            Dim potentialSource = CType(sender, PotentialSourceViewModel)
            Dim importSource As IImportSource = potentialSource.GetSource()
            AssertWorkbookAndApplicationStillExist(importSource)

            SourceFileOpener.CheckIfExcelAvailable(importSource.Wb.Application, True)

            If AskForConfirmation() <> MsgBoxResult.Ok Then
                Exit Sub
            End If

            _linkWrapper.ForceLink(importSource)

            FillPotentialSources()
            CheckOutdated(importSource)
            UpdateFromSource(importSource)
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Force link and update from information window", True, Nothing)
        End Try

    End Sub

    Private Shared Function AskForConfirmation() As MsgBoxResult
        Return UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.ConfirmForceLink,
                              MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Critical,
                              Messages.Instance.Common.TitleWarning)
    End Function

    ''' <summary>
    ''' Copies the path stored on the link, not the path of any currently found source.
    ''' </summary>
    Private Sub CopySourcePath()
        ClipboardWrapper.SetDataObject(LastUpdateSourcePath)
    End Sub

    ''' <summary>
    ''' Only the wrapper is cleaned; handlers attached to the current entries are left in place.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _linkWrapper.CleanObjects()
    End Sub

End Class

''' <summary>
''' The constructor assigns SourceDisplayer before setting DataContext and calling
''' InitializeComponent, so commands bound from XAML find it set. The Close event from the view
''' model closes this window.
''' </summary>
Public Class SourceFinderWindow
    Inherits WpfWindow
    Implements ISourceFinderWindow

    Friend Sub New(viewModel As SourceFinderViewModel)
        viewModel.SourceDisplayer = New SourceDisplayer(Me)
        DataContext = viewModel
        AddHandler viewModel.Close, Sub() Me.Close()

        InitializeComponent()
    End Sub

    Public Function GetHandle() As IntPtr Implements ISourceFinderWindow.GetHandle
        Return Me.GetWindowHandle()
    End Function

    ''' <summary>
    ''' Centres on the main window's rectangle using ActualWidth and ActualHeight. For example, a
    ''' parent with left 100 and width 800 and a 400-wide window gives a left of 300. Before layout,
    ''' the actual sizes are 0, so the window's corner lands on the parent's centre.
    ''' </summary>
    Public Sub CenterToParentWindow() Implements ISourceFinderWindow.CenterToParentWindow
        Dim rectangleService As New WindowRectangleService
        Dim parentRectangle As System.Drawing.RectangleF = rectangleService.GetMainWindowRectangle()
        Me.Left = parentRectangle.Left + (parentRectangle.Width - Me.ActualWidth) / 2
        Me.Top = parentRectangle.Top + (parentRectangle.Height - Me.ActualHeight) / 2
    End Sub

End Class

End Namespace
