Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools
Imports Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Flags choosing which PowerPoint state checks run before an action, the PowerPoint twin of
''' ExcelEngineCheckList. PerformChecksAndDisplayUserMessages runs them in a fixed order, stops at
''' the first failure and tells the user why; the result carries the selection when one was asked
''' for.
''' </summary>
Public Class PowerpointEngineCheckList
    Implements IEngineCheckList

    ''' <summary>An active presentation (and window) must exist.</summary>
    Public Property CheckForActivePresentation As Boolean
    ''' <summary>The active presentation must not be read-only.</summary>
    Public Property CheckForReadOnly As Boolean
    ''' <summary>The active presentation must hold at least one slide.</summary>
    Public Property CheckForNonEmptyPresentation As Boolean
    Public Property CheckForSlideSelected As Boolean
    Public Property CheckForShape As Boolean
    Public Property CheckForShapeOrText As Boolean
    Public Property CheckForSingleShapeOrText As Boolean
    Public Property CheckForSlideOrShapeSelected As Boolean
    Public Property CheckForHyperlinksOrShapeOrTable As Boolean
    ''' <summary>When set, the active window's view must be one of these.</summary>
    Public Property CheckForActiveWindowView As List(Of PpViewType)

    Public Sub New(activePresentation As Boolean, checkIfReadOnly As Boolean)
        CheckForActivePresentation = activePresentation
        CheckForReadOnly = checkIfReadOnly
    End Sub

    ''' <summary>Uses the engine's PowerPoint application; a failure is shown to the user.</summary>
    Public Function PerformChecks() As Boolean Implements IEngineCheckList.PerformChecks
        Return PerformChecksAndDisplayUserMessages(Engine.PowerPoint.Application, Me).CheckResult
    End Function

    ''' <summary>displayMessages False leaves the failure's message in the result for the caller to report.</summary>
    Public Shared Function PerformChecksAndDisplayUserMessages(app As Application, checkList As PowerpointEngineCheckList, Optional displayMessages As Boolean = True) As PowerpointEngineCheckResult
        Dim result = PerformChecks(app, checkList)
        If displayMessages AndAlso Not result.CheckResult AndAlso Not String.IsNullOrEmpty(result.ErrorMessage) Then
            Common.UserDialog.ShowMsgBox(result.ErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground,
                                         Messages.Instance.Common.TitleActionImpossible)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Runs the checks without showing anything; on failure CheckResult is False and ErrorMessage
    ''' says why.
    ''' </summary>
    Public Shared Function PerformChecks(app As Application, checkList As PowerpointEngineCheckList) As PowerpointEngineCheckResult
        Dim result As New PowerpointEngineCheckResult(False)
        Dim fail = Function(message As String) As PowerpointEngineCheckResult
                       result.ErrorMessage = message
                       Return result
                   End Function

        If app Is Nothing Then Return fail(Messages.PowerPoint.PptMissing)

        Dim presentation As Presentation = Nothing
        If checkList.CheckForActivePresentation Then
            If app.Presentations.Count = 0 OrElse app.Windows.Count = 0 Then Return fail(Messages.PowerPoint.PresMissing)
            presentation = app.ActivePresentation
            If presentation Is Nothing Then Return fail(Messages.PowerPoint.PresMissing)
            If checkList.CheckForReadOnly AndAlso presentation.ReadOnly = Microsoft.Office.Core.MsoTriState.msoTrue Then
                Return fail(Messages.PowerPoint.PresReadOnly)
            End If
            If checkList.CheckForNonEmptyPresentation AndAlso presentation.Slides.Count = 0 Then
                Return fail(Messages.PowerPoint.ActivePresentationShouldContainSlides)
            End If
        End If

        If checkList.CheckForActiveWindowView IsNot Nothing AndAlso app.Windows.Count > 0 Then
            If Not checkList.CheckForActiveWindowView.Contains(app.ActiveWindow.ViewType) Then
                Return fail(Messages.PowerPoint.WrongPptView)
            End If
        End If

        Dim needsSelection = checkList.CheckForSlideSelected OrElse checkList.CheckForShape OrElse checkList.CheckForShapeOrText OrElse
                             checkList.CheckForSingleShapeOrText OrElse checkList.CheckForSlideOrShapeSelected OrElse checkList.CheckForHyperlinksOrShapeOrTable
        If needsSelection Then
            If app.Windows.Count = 0 Then Return fail(Messages.PowerPoint.PresMissing)
            Dim selection = app.ActiveWindow.Selection
            result.InitializeRangeSelection(selection)
            Dim type = If(selection Is Nothing, PpSelectionType.ppSelectionNone, selection.Type)
            Dim hasShapes = type = PpSelectionType.ppSelectionShapes OrElse type = PpSelectionType.ppSelectionText
            Dim hasText = type = PpSelectionType.ppSelectionText

            If checkList.CheckForSlideSelected AndAlso type = PpSelectionType.ppSelectionNone AndAlso app.ActiveWindow.View.Slide Is Nothing Then
                Return fail(Messages.PowerPoint.NoSlideSelected)
            End If
            If checkList.CheckForShape AndAlso type <> PpSelectionType.ppSelectionShapes Then
                Return fail(Messages.PowerPoint.ShapeMustBeSelected)
            End If
            If checkList.CheckForShapeOrText AndAlso Not hasShapes Then
                Return fail(Messages.PowerPoint.ShapeMustBeSelected)
            End If
            If checkList.CheckForSingleShapeOrText AndAlso (Not hasShapes OrElse (type = PpSelectionType.ppSelectionShapes AndAlso selection.ShapeRange.Count <> 1)) Then
                Return fail(Messages.PowerPoint.SingleShapeMustBeSelected)
            End If
            If checkList.CheckForSlideOrShapeSelected AndAlso type = PpSelectionType.ppSelectionNone Then
                Return fail(Messages.PowerPoint.SlideOrShapeMustBeSelected)
            End If
            If checkList.CheckForHyperlinksOrShapeOrTable AndAlso Not hasShapes Then
                Return fail(Messages.PowerPoint.ShapeMustBeSelected)
            End If
        End If

        result.CheckResult = True
        Return result
    End Function
End Class
