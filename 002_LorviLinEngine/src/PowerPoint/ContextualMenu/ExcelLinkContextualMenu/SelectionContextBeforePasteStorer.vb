' Decides at paste time whether the Excel link context should be recorded and, if so, builds it.
' Store clears SelectionContextBeforePaste first and classifies the selection as a single table in
' text mode or a single group. It builds the context through SelectionContextBeforePasteBuilder
' only when ContextIsCorrect passes; otherwise the property stays Nothing for that paste.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class SelectionContextBeforePasteStorer
    Private ReadOnly _application As Application
    Private ReadOnly _excelClipboardReader As IExcelClipboardReader

    Public Sub New(application As Application, excelClipboardReader As IExcelClipboardReader)
        _application = application
        _excelClipboardReader = excelClipboardReader
    End Sub

    Public Property SelectionContextBeforePaste As SelectionContextBeforePaste

    Public Sub Store(selection As Selection)

        ' Cleared first so a rejected paste never leaves the previous paste's context behind.
        SelectionContextBeforePaste = Nothing
        Dim selectedShapes = selection.SaferShapes()
        Dim userPastedInTableCell = Me.UserPastedInTableCell(selectedShapes, selection.Type)
        Dim userPastedInGroup = Me.UserPastedInGroup(selectedShapes)
        If (Not ContextIsCorrect(userPastedInTableCell, userPastedInGroup)) Then
            Return
        End If

        SelectionContextBeforePaste = SelectionContextBeforePasteBuilder.BuildSelectionContextBeforePaste(selection, userPastedInTableCell)
    End Sub

    Protected Overridable Function ContextIsCorrect(pastedInTableCell As Boolean, pastedInGroup As Boolean) As Boolean
        ' AndAlso stops at the first failing check, so the clipboard is only inspected when the
        ' feature is active and the active window is in normal view.
        Return FeatureManager.GetInstance().IsFeatureActive(Features.ExcelLink) AndAlso
            _application.ActiveWindow.ActualViewType = PpViewType.ppViewNormal AndAlso
            _excelClipboardReader.ContainsImportableDataFromExcel() AndAlso
            IsSupportedCase(pastedInTableCell, pastedInGroup)
    End Function

    ''' <summary>
    ''' Rejects an Excel range pasted into a table cell and an Excel chart pasted into a group; any
    ''' other element type or location is supported.
    ''' </summary>
    Private Function IsSupportedCase(pastedInTableCell As Boolean, pastedInGroup As Boolean) As Boolean
        Try
            Dim importableExcelElement As IImportableExcelElement = _excelClipboardReader.GetExcelImportableElement()

            ' User not supported cases
            ' We don't support the following features in table cells or in Group Shape.
            ' Simpler to tell the user that it does not work, because otherwise there are nearly no
            ' simpler way to retrieve the initial selection context (we don't want to insert excel content in the Master PowerPoint Slide).
            ' Moreover, it is not a core feature.

            If importableExcelElement.GetExcelElementType() = ExcelElementType.Range AndAlso pastedInTableCell Then Return False

            If importableExcelElement.GetExcelElementType() = ExcelElementType.Chart AndAlso pastedInGroup Then Return False

            Return True
        Catch e As Exception
            Log.Error(
                "[Excel Link Contextual Menu] An exception was thrown when checking if Excel importable element is supported",
                e)
            Return False
        Finally
            ' Runs on every path, including the early returns and the exception.
            Com.GarbageCollect()
        End Try
    End Function

    ''' <summary>
    ''' True only when the single selected shape is a table and the selection is text, meaning the
    ''' cursor is inside a cell.
    ''' </summary>
    Private Shared Function UserPastedInTableCell(selectedShapes As IList(Of Shape), selectionType As PpSelectionType) As Boolean
        Dim selectedShapeIsASingleTable = selectedShapes.Count = 1 AndAlso selectedShapes.Single().IsTable()
        Return selectedShapeIsASingleTable AndAlso selectionType = PpSelectionType.ppSelectionText
    End Function

    Private Shared Function UserPastedInGroup(selectedShapes As IList(Of Shape)) As Boolean
        ' A single selected group counts whatever the selection type is.
        Dim selectedShapeIsASingleGroup = selectedShapes.Count = 1 AndAlso selectedShapes.Single().IsGroupShape()
        Return selectedShapeIsASingleGroup
    End Function

End Class
End Namespace
