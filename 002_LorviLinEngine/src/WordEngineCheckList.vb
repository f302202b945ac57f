' Checks that Word is in a state an action can run against, and throws an exception at the first
' failed check instead of returning false. A caller creates the list, sets the Friend flags it
' needs, and calls PerformChecks. PerformChecks hands the current Word application and the list to
' the shared Assert, which reads the flags and runs the matching helpers in a fixed order: the
' document checks first, then the view, then the selection. The selection is fetched once and
' passed to every selection check.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.Word
Imports Microsoft.Office.Interop.Word

Partial Friend Class WordEngineCheckList
    Implements IEngineCheckList

    ''' <summary>
    ''' Set only in the constructor; when False, Assert skips the document lookup and leaves
    ''' document as Nothing.
    ''' </summary>
    Private ReadOnly _checkForActiveDoc As Boolean
    ''' <summary>
    ''' Always True after construction, so every run checks the view.
    ''' </summary>
    Private ReadOnly _checkForNormalView As Boolean

    ''' <summary>
    ''' These two flags are not assigned in the constructor, so they keep the Boolean default of
    ''' False, and the shape-count checks stay off unless a caller turns them on.
    ''' </summary>
    Friend CheckForSingleShapeOrInlineShapeSelected As Boolean
    Friend CheckForAtLeastOneShapeOrInlineShapeSelected As Boolean
    Friend CheckForNotShapeSelected As Boolean
    Friend CheckForInlineShapeNotPartOfSmartArt As Boolean
    Friend CheckForStandardSelection As Boolean
    Friend CheckThatSelectionIsRangeAndNotEmpty As Boolean
    Friend CheckForProtection As Boolean

    Public Sub New(checkForActiveDoc As Boolean)
        _checkForActiveDoc = checkForActiveDoc

        ' Set default checks value
        CheckForNotShapeSelected = False
        CheckForInlineShapeNotPartOfSmartArt = False
        _checkForNormalView = True
        CheckForStandardSelection = True
        CheckThatSelectionIsRangeAndNotEmpty = False
        CheckForProtection = False
    End Sub

    ''' <summary>
    ''' Any failed check throws out of Assert, so reaching the return means every enabled check
    ''' passed; the result is never False.
    ''' </summary>
    Public Function PerformChecks() As Boolean Implements IEngineCheckList.PerformChecks
        Assert(Engine.Word.Application, Me)
        Return True
    End Function

    Friend Shared Sub Assert(wordApplication As Microsoft.Office.Interop.Word.Application,
                             checks As WordEngineCheckList)

        Dim document As Document = Nothing
        If checks._checkForActiveDoc Then
            document = AssertHasActiveDocument(wordApplication)
        End If

        ' Reads the document found by the active-document check above, so it needs
        ' _checkForActiveDoc set as well.
        If checks.CheckForProtection Then
            AssertDocumentIsNotProtected(document)
        End If

        If checks._checkForNormalView Then
            AssertViewIsNormal(wordApplication)
        End If

        ' Runs whatever the flags say, so when Word reports no selection the action is cancelled
        ' even if no selection check is enabled.
        Dim selection = AssertHasSelection(wordApplication)
        If checks.CheckForSingleShapeOrInlineShapeSelected Then
            AssertSingleShapeOrInlineShapeIsSelected(selection)
        End If

        If checks.CheckForAtLeastOneShapeOrInlineShapeSelected Then
            AssertAtLeastOneShapeOrInlineShapeSelected(selection)
        End If

        If checks.CheckForStandardSelection Then
            AssertSelectionIsStandard(selection)
        End If

        If checks.CheckThatSelectionIsRangeAndNotEmpty Then
            AssertSelectionIsRangeAndNotEmpty(selection)
        End If

        If checks.CheckForNotShapeSelected Then
            AssertSelectionIsNotAShape(selection)
        End If

        If checks.CheckForInlineShapeNotPartOfSmartArt Then
            AssertInlineShapeIsNotPartOfSmartArt(selection)
        End If
    End Sub

    Private Shared Function AssertHasSelection(wordApplication As Microsoft.Office.Interop.Word.Application) As Microsoft.Office.Interop.Word.Selection
        Dim selection = wordApplication.Selection
        If selection Is Nothing Then
            ' Throws CancelActionException here, not a message exception like the other checks.
            Throw New CancelActionException()
        End If
        Return selection
    End Function

    Private Shared Sub AssertViewIsNormal(wordApplication As Microsoft.Office.Interop.Word.Application)
        Dim window = wordApplication.ActiveWindow
        Dim view = window.View
        ' Throws when the view is master, outline, print preview or reading view; any other type,
        ' such as print layout, passes.
        If Not (view.Type <> WdViewType.wdMasterView AndAlso
                view.Type <> WdViewType.wdOutlineView AndAlso
                view.Type <> WdViewType.wdPrintPreview) OrElse
           view.Type = WdViewType.wdReadingView Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Word.ViewIsNotNormal)
        End If
    End Sub

    Private Shared Sub AssertDocumentIsNotProtected(document As Microsoft.Office.Interop.Word.Document)
        If Not document.ProtectionType = WdProtectionType.wdNoProtection Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Word.DocIsProtected)
        End If
    End Sub

    Private Shared Function AssertHasActiveDocument(wordApplication As Microsoft.Office.Interop.Word.Application) As Microsoft.Office.Interop.Word.Document
        Dim document = wordApplication.ActiveDocumentOrNothing
        If document Is Nothing Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Word.NoDocumentOpened)
        End If
        Return document
    End Function

    Private Shared Sub AssertSingleShapeOrInlineShapeIsSelected(selection As Microsoft.Office.Interop.Word.Selection)

        Dim CheckOk As Boolean = False

        ' An inline shape selection passes on its own. A shape selection passes when the shape
        ' range has exactly one member or cannot be read, so selecting two floating shapes fails.
        ' Any other selection type fails.
        If selection.Type = WdSelectionType.wdSelectionInlineShape Then
            CheckOk = True
        ElseIf selection.Type = WdSelectionType.wdSelectionShape Then

            Dim shapeRange = ToolsWord.TryGetShapeRange(selection)

            If shapeRange IsNot Nothing AndAlso shapeRange.Count <> 1 Then
                CheckOk = False
            Else
                CheckOk = True
            End If

        Else
            CheckOk = False
        End If

        If Not CheckOk Then Throw New ImpossibleActionMessageException(Messages.Instance.ExcelWordPptLink.SingleShapeMustBeSelected)

    End Sub

    Private Shared Sub AssertAtLeastOneShapeOrInlineShapeSelected(selection As Microsoft.Office.Interop.Word.Selection)
        If selection.Type <> WdSelectionType.wdSelectionShape AndAlso selection.Type <> WdSelectionType.wdSelectionInlineShape Then
            Throw New ImpossibleActionMessageException(Messages.Instance.ExcelWordPptLink.AtLeastOneShapeMustBeSelected)
        End If
    End Sub

    Private Shared Sub AssertSelectionIsStandard(selection As Microsoft.Office.Interop.Word.Selection)
        ' Only no selection, block and frame selections are rejected; text, inline shape and shape
        ' selections fall through and pass.
        Select Case selection.Type
            Case WdSelectionType.wdNoSelection
                Throw New ImpossibleActionMessageException(Messages.Instance.Word.NoSelection)
            Case WdSelectionType.wdSelectionBlock
                Throw New ImpossibleActionMessageException(Messages.Instance.Word.BlockSelection)
            Case WdSelectionType.wdSelectionFrame
                Throw New ImpossibleActionMessageException(Messages.Instance.Word.IncorrectSelection)
        End Select
    End Sub

    Private Shared Sub AssertSelectionIsRangeAndNotEmpty(selection As Microsoft.Office.Interop.Word.Selection)
        ' Equal Start and End, such as 10 and 10, mean a collapsed insertion point with no
        ' characters selected.
        If selection.Start = selection.End Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Word.EmptyRangeSelection)
        End If
        ' A shape selection is rejected even when it spans characters.
        If selection.Type = WdSelectionType.wdSelectionShape Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Word.IncorrectSelection)
        End If

    End Sub

    ''' <summary>An inline shape selected inside a SmartArt cannot be worked on alone.</summary>
    Private Shared Sub AssertInlineShapeIsNotPartOfSmartArt(selection As Microsoft.Office.Interop.Word.Selection)
        ' Other selection types pass untouched; only an inline shape selection is inspected.
        If selection.Type <> WdSelectionType.wdSelectionInlineShape Then Return
        If selection.InlineShapes.Cast(Of InlineShape)().Any(Function(shape) shape.Type = WdInlineShapeType.wdInlineShapeSmartArt) Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Word.IncorrectSelection)
        End If
    End Sub

    Private Shared Sub AssertSelectionIsNotAShape(selection As Microsoft.Office.Interop.Word.Selection)
        If selection.Type = WdSelectionType.wdSelectionShape Then
            ' Uses ErrorMessageException, unlike the ImpossibleActionMessageException thrown by
            ' the other selection checks.
            Throw New ErrorMessageException(Messages.Instance.Word.Library.IncorrectSelectionShape)
        End If
    End Sub

End Class
