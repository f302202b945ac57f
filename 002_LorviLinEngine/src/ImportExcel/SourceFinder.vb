Imports LorviLin.Engine.Addin
Imports LorviLin.Stats.Tracking
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ExcelExport.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports Microsoft.Office.Interop

Namespace ImportExcel
  Partial Public Class SourceFinder
    Private ReadOnly _modalWindowDisplayer As IModalWindowDisplayer

    Public Sub New(modalWindowDisplayer As IModalWindowDisplayer)
      Me._modalWindowDisplayer = modalWindowDisplayer
    End Sub

    ''' <summary>
    ''' Displays the source file corresponding to the unique link on the selected shape if found.
    ''' If no link is selected or several shapes have links or impossible to open
    ''' the source(s) LorviLin will launch the source finder
    ''' </summary>
    ''' <param name="selection">Current selection to search a link in</param>
    Friend Sub DisplaySourceIfUniqueOrLaunchSourceFinder(ByVal selection As MsPowerPoint.Selection)
      ' Only the first link of the selection is used. With no linked shape this is Nothing, and
      ' the shared overload then throws DataIsNoImport.
      Dim firstPptLink = New OfficeObjectsWrappers.PptSelectionWrapper(selection).GetSelectedLinks().FirstOrDefault()
      Me.DisplaySourceIfUniqueOrLaunchSourceFinder(firstPptLink)
    End Sub

    ''' <summary>
    ''' Displays the source file corresponding to the unique link on the selected field if found.
    ''' If no link is selected or several fields have links or impossible to open
    ''' the source(s) LorviLin will launch the source finder
    ''' </summary>
    ''' <param name="selection">Current selection to search a link in</param>
    Friend Sub DisplaySourceIfUniqueOrLaunchSourceFinder(ByVal selection As MsWord.Selection)
      Dim uniqueLink As ILorviLinLink = Me.GetLinkInSelection(selection)

      Me.DisplaySourceIfUniqueOrLaunchSourceFinder(uniqueLink)
    End Sub

    ''' <summary>
    ''' Displays the source file corresponding to the unique link on the selected shape if found. Executes the
    ''' callBack action in failure case
    ''' </summary>
    ''' <param name="selection">Current selection to search a link in</param>
    ''' <param name="failedCallBack">Action to be executed in failure case</param>
    Friend Sub TryDisplaySource(ByVal selection As MsPowerPoint.Selection, ByVal failedCallBack As Action(Of ILorviLinLink, Integer, OpenSourceFileResult))
      Dim firstPptLink = New OfficeObjectsWrappers.PptSelectionWrapper(selection).GetSelectedLinks().FirstOrDefault()

      ' Wraps the caller's callback so that it also receives the link that was looked up here.
      Me.TryDisplaySource(firstPptLink, Sub(nbPotentialSources, openResult) failedCallBack(firstPptLink,
                                                                                           nbPotentialSources, openResult))
    End Sub

    ''' <summary>
    ''' Launches the source finder if a unique link is selected and the source finder
    ''' </summary>
    ''' <param name="selection">Current selection to search a link in</param>
    Friend Sub LaunchSourceFinder(ByVal selection As MsWord.Selection)
      Dim uniqueLink As ILorviLinLink = Me.GetLinkInSelection(selection)
      Me.LaunchSourceFinder(uniqueLink)
    End Sub

    ''' <summary>
    ''' One shape together with one inline shape still passes. The check throws only when either
    ''' count alone is above one.
    ''' </summary>
    Private Shared Sub ThrowIfSeveralShapesSelected(ByVal shapeRangeCount As Integer, ByVal inlineShapesCount As Integer)
      If shapeRangeCount > 1 OrElse inlineShapesCount > 1 Then
        Throw New ErrorMessageException(Messages.PowerPoint.SeveralShapesSelected)
      End If
    End Sub

    ''' <summary>
    ''' The first link of the Word selection; several shapes, or several inline shapes, selected at
    ''' once are refused.
    ''' </summary>
    Private Function GetLinkInSelection(ByVal selection As MsWord.Selection) As ILorviLinLink
      Dim shapes = Tools.ToolsWord.TryGetShapeRange(selection)
      ThrowIfSeveralShapesSelected(If(shapes Is Nothing, 0, shapes.Count), selection.InlineShapes.Count)
      Return New OfficeObjectsWrappers.WordSelectionWrapper(selection).GetSelectedLinks().FirstOrDefault()
    End Function

    Private Sub LaunchSourceFinder(ByVal link As ILorviLinLink)
      Me.ThrowIfLinkIsNothing(link)

      Me.LaunchSourceFinderDialogAndReleaseLinkData(link)
    End Sub

    ''' <summary>
    ''' Throws if given link nothing
    ''' </summary>
    ''' <param name="link">Link understudy</param>
    Private Shared Sub ThrowIfLinkIsNothing(ByVal link As ILorviLinLink)
      If link Is Nothing Then
        Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.DataIsNoImport)
      End If
    End Sub

    ''' <summary>
    ''' Displays the source file corresponding to the unique link on the selected shape if found.
    ''' If no link is selected or several shapes have links or impossible to open
    ''' the source(s) LorviLin will launch the source finder
    ''' </summary>
    Private Sub DisplaySourceIfUniqueOrLaunchSourceFinder(ByVal link As ILorviLinLink)
      ' The count and open result are ignored. Any failure opens the picker, even after a failure
      ' message was already shown.
      Me.TryDisplaySource(link, Sub(dummyInt, dummyOpenResult) Me.LaunchSourceFinderDialogAndReleaseLinkData(link))
    End Sub

    ''' <summary>
    ''' Displays the source file corresponding to given link if found.
    ''' If no link is selected or several shapes have links or impossible to open
    ''' the source(s) LorviLin will launch the source finder
    ''' </summary>
    Private Sub TryDisplaySource(ByVal link As ILorviLinLink, failedCallBack As Action(Of Integer, OpenSourceFileResult))
      Me.ThrowIfLinkIsNothing(link)

      ' Keeps the enum's default value when the first search already finds sources, and the
      ' callback then receives that default.
      Dim openWbResult As OpenSourceFileResult
      Dim potentialSources = Source.WorkbookParser.GetPotentialSources(link.StoredSourceInformation)
      ' The last used workbook is opened only when no open workbook yields a candidate source.
      If potentialSources.Count = 0 Then
        Dim openAndGetSourcesResult = TryToOpenLastUsedWorkbookAndGetPotentialSources(link)
        potentialSources = openAndGetSourcesResult.Item1
        openWbResult = openAndGetSourcesResult.Item2
      End If

      ' A forwarded open ends here without a message and without the failure callback.
      If openWbResult = OpenSourceFileResult.OpenActionForwardedToIManage Then
        Return
      End If

      Dim sourceFinder = New Source.ConflictStateFinder(potentialSources, link)
      Dim conflictState = sourceFinder.ComputeState()

      ' With no preferred source, the callback always runs. A message is shown first only when
      ' there is no candidate at all.
      If conflictState.PreferredSource IsNot Nothing Then
        FocusSource(conflictState.PreferredSource)
      Else
        If potentialSources.Count = 0 Then
          If openWbResult <> OpenSourceFileResult.Success Then
            ImpossibleActionMessageOnOpenFail(openWbResult)
          Else
            UserDialog.ImpossibleActionMessage(String.Format(Messages.Instance.ExcelWordPptLink.SourceNotFoundInLastFile,
                                                          link.StoredSourceInformation.SourceWbFriendlyName))
          End If
        End If
        ' Runs after any message above, so the picker appears once the message is dismissed.
        failedCallBack(potentialSources.Count, openWbResult)
      End If
    End Sub

    Friend Shared Sub ImpossibleActionMessageOnOpenFail(openResult As OpenSourceFileResult)
      Select Case openResult
        ' These results need no message.
        Case OpenSourceFileResult.Success, OpenSourceFileResult.OpenActionForwardedToIManage
          'nothing
        Case OpenSourceFileResult.SourceNeverSaved
          UserDialog.ImpossibleActionMessage(Messages.Instance.ExcelWordPptLink.WbNeverSaved)
        Case OpenSourceFileResult.FileDoesntExist
          UserDialog.ImpossibleActionMessage(Messages.Instance.ExcelWordPptLink.FileNotFound)
        Case OpenSourceFileResult.AlreadyOpened
          UserDialog.ImpossibleActionMessage(Messages.Instance.ExcelWordPptLink.WbAlreadyOpened)
        Case OpenSourceFileResult.SameNameAlreadyOpened
          UserDialog.ImpossibleActionMessage(Messages.Instance.Excel.WbWithSameNameAlreadyOpen)
        ' Any other result falls back to the generic not-found-or-opened message.
        Case Else
          UserDialog.ImpossibleActionMessage(Messages.Instance.ExcelWordPptLink.SourceFileNotFoundOrOpened)
      End Select
    End Sub

    Private Shared Sub FocusSource(ByVal source As Source.IImportSource)
      ' The sheet, range and drawing objects are unhidden first. The check below then reads their
      ' state after these calls, and activation is skipped if something stayed hidden.
      source.MakeWorkSheetVisibleIfNeeded(True)
      source.AskToMakeRangeVisibleIfNeeded()
      source.EnableDrawingObjectsDisplayIfNeeded()

      If Not source.IsInHiddenWorksheet AndAlso Not source.IsRangeTotallyHidden Then
        source.Activate()
        source.Application.FocusExcelWindow()
      End If
    End Sub

    Private Shared Function TryToOpenLastUsedWorkbookAndGetPotentialSources(ByVal link As ILorviLinLink) _
      As Tuple(Of List(Of Source.IImportSource), OpenSourceFileResult)

      Dim openWbAfterInstruction = True
      ' The chooser always accepts.
      Dim fileChooser = Function() True
      Dim sourceFileOpener = New Helpers.SourceFileOpener(openWbAfterInstruction, fileChooser, True, False)
      Dim openWbResult = sourceFileOpener.Open(link)

      ' After a successful open the workbook is parsed again to find the sources it now provides.
      If openWbResult = OpenSourceFileResult.Success Then
        Return New Tuple(Of List(Of Source.IImportSource), OpenSourceFileResult)(
          Source.WorkbookParser.GetPotentialSources(link.StoredSourceInformation), openWbResult)
      ElseIf openWbResult = OpenSourceFileResult.OpenActionForwardedToIManage Then
        Return New Tuple(Of List(Of Source.IImportSource), OpenSourceFileResult)(New List(Of Source.IImportSource),
                                                                           openWbResult)
      Else
        ' Only a failed open is closed. On success the workbook stays open so the found sources
        ' can be focused.
        sourceFileOpener.Close()
        Return New Tuple(Of List(Of Source.IImportSource), OpenSourceFileResult)(New List(Of Source.IImportSource),
                                                                           openWbResult)
      End If
    End Function

    Private Sub LaunchSourceFinderDialogAndReleaseLinkData(ByVal data As ILorviLinLink)
      ' The link built by the dialog is released here because this path does not hand it on.
      Dim dataForFrontEnd = Me.LaunchSourceFinderDialog(data)
      dataForFrontEnd.Release()
    End Sub

    Friend Function LaunchSourceFinderDialog(data As ILorviLinLink) As LorviLinLink.ILorviLinLink
      ' PowerPoint link types are tracked as a source change, and all other links as a placeholder
      ' edit.
      If TypeOf data Is LorviLinLink.LorviLinLinkPowerPointShape OrElse
         TypeOf data Is LorviLinLink.LorviLinLinkPowerPointText OrElse
         TypeOf data Is LorviLinLinkPowerPointTable Then
        StatsTracker.TrackSingleAction(LorviLinActions.PPTFindTheSource)
      Else
        StatsTracker.TrackSingleAction(LorviLinActions.WRDFindTheSource)
      End If


      ' The host process's main window is brought to the front so the modal dialog opens over it.
      Dim powerpointWindowHandle As IntPtr = Process.GetCurrentProcess().MainWindowHandle
      WindowsAPI.NativeAPI.TrySetForeGroundWindow(powerpointWindowHandle)
      ' The view model is disposed only after the modal window has closed.
      Using sourceFinder = New SourceFinderViewModel(data)
        Dim window = New SourceFinderWindow(sourceFinder)

        Me._modalWindowDisplayer.DisplayModal(window)
      End Using
      ' Built from the data exported by the dialog. The caller owns the result and must release
      ' it.
      Return data.ExportedData.ToLorviLinLink()
    End Function
  End Class
End Namespace
