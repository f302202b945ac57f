' Temporarily changes Excel options around copying a range, then puts them back. Build picks the
' subclass from the picture appearance: screen appearance gets the display-oriented switcher with
' the workbook's first window, and any other value gets the print-oriented one. Subclasses are
' driven in the order Save, Switch, Restore, and both use the page-break and comment helpers
' defined here.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.Excel.OptionSwitcher
    Public MustInherit Class ExcelOptionSwitcherBase
        Implements IDisposable

        Private ReadOnly _commentVisibilitySwitcher As CommentsVisibilitySwitcher
        Private _savedDisplayPagBreaks As Boolean


        Public MustOverride Sub Save()
        Public MustOverride Sub Switch()
        Public MustOverride Sub Restore()

        Public Shared Function Build(range As MsExcel.Range, appXls As MsExcel.Application, pictureAppearance As MsExcel.XlPictureAppearance) As ExcelOptionSwitcherBase
            If (pictureAppearance = MsExcel.XlPictureAppearance.xlScreen) Then
                Return New ExcelOptionSwitcherForCopyAsDisplayed(appXls, range.Worksheet, range.ParentWorkbook.FirstWindow())

            Else
                Return New ExcelOptionSwitcherForCopyAsPrinted(appXls, range.Worksheet)

            End If
        End Function


        Sub New(appXls As MsExcel.Application, worksheet As MsExcel.Worksheet)
            Me.AppXls = appXls
            Me.Worksheet = worksheet

            ' The comment-visibility switcher is configured once from the effective account
            ' setting, is owned by this object, and is released in Dispose.
            Me._commentVisibilitySwitcher = New CommentsVisibilitySwitcher(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportRestoreCommentsVisibility)
        End Sub

        Protected ReadOnly Property AppXls As MsExcel.Application
        Protected ReadOnly Property Worksheet As MsExcel.Worksheet

        Protected Sub SaveDisplayPageBreaks()
            Me._savedDisplayPagBreaks = Me.Worksheet.DisplayPageBreaks
        End Sub

        Protected Sub HidePageBreaks()
            If (Me.Worksheet.DisplayPageBreaks) Then Me.Worksheet.DisplayPageBreaks = False
        End Sub

        Protected Sub RestorePageBreaks()
            ' Writes only when the current state differs from the one captured by
            ' SaveDisplayPageBreaks, so that method must have run first for the comparison to mean
            ' anything.
            If (Me.Worksheet.DisplayPageBreaks <> Me._savedDisplayPagBreaks) Then Me.Worksheet.DisplayPageBreaks = Me._savedDisplayPagBreaks
        End Sub

        Protected Sub HideComments()
            Me._commentVisibilitySwitcher.Hide(Me.AppXls)
        End Sub

        Protected Sub RestoreCommentsVisibility()
            Me._commentVisibilitySwitcher.Restore(Me.AppXls)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me._commentVisibilitySwitcher.Dispose()
        End Sub

    End Class
End Namespace
