' Prepares a worksheet's page setup for copying as printed, then restores it. Save records six
' PageSetup values plus the page-break display. Switch turns off gridlines, black-and-white, print
' titles and headings, shows errors as displayed, and hides page breaks and comments. Restore puts
' back each saved value only where it differs from the current one.
Imports Microsoft.Office.Interop

Namespace Tools.Excel.OptionSwitcher
    Friend Class ExcelOptionSwitcherForCopyAsPrinted
        Inherits ExcelOptionSwitcherBase

        Private _savedPrintGridLines As Boolean
        Private _savedPrintBlackAndWhite As Boolean
        Private _savedPrintTitleColumns As String
        Private _savedPrintTitleRows As String
        Private _savedPrintErrors As MsExcel.XlPrintErrors
        Private _savedPrintHeadings As Boolean


        Public Sub New(appXls As MsExcel.Application, worksheet As MsExcel.Worksheet)
            MyBase.New(appXls, worksheet)
        End Sub

        Public Overrides Sub Save()
            Me._savedPrintGridLines = Me.Worksheet.PageSetup.PrintGridlines
            Me._savedPrintBlackAndWhite = Me.Worksheet.PageSetup.BlackAndWhite
            Me._savedPrintTitleColumns = Me.Worksheet.PageSetup.PrintTitleColumns
            Me._savedPrintTitleRows = Me.Worksheet.PageSetup.PrintTitleRows
            Me._savedPrintErrors = Me.Worksheet.PageSetup.PrintErrors
            Me._savedPrintHeadings = Me.Worksheet.PageSetup.PrintHeadings

            Me.SaveDisplayPageBreaks()
        End Sub


        Public Overrides Sub Switch()
            If (Me.Worksheet.PageSetup.PrintGridlines) Then Me.Worksheet.PageSetup.PrintGridlines = False
            If (Me.Worksheet.PageSetup.BlackAndWhite) Then Me.Worksheet.PageSetup.BlackAndWhite = False
            ' VB string comparison treats Nothing as equal to an empty string, so a missing title
            ' range is left untouched and only a title that is actually set gets cleared.
            If (Me.Worksheet.PageSetup.PrintTitleColumns <> String.Empty) Then Me.Worksheet.PageSetup.PrintTitleColumns = String.Empty
            If (Me.Worksheet.PageSetup.PrintTitleRows <> String.Empty) Then Me.Worksheet.PageSetup.PrintTitleRows = String.Empty
            ' The enum converts to Boolean, which is true for any nonzero member.
            ' xlPrintErrorsDisplayed is the zero member, so only the other error print modes are
            ' overwritten.
            If (Me.Worksheet.PageSetup.PrintErrors) Then Me.Worksheet.PageSetup.PrintErrors = MsExcel.XlPrintErrors.xlPrintErrorsDisplayed
            If (Me.Worksheet.PageSetup.PrintHeadings) Then Me.Worksheet.PageSetup.PrintHeadings = False

            Me.HidePageBreaks()
            Me.HideComments()
        End Sub

        Public Overrides Sub Restore()
            ' Comparing before assigning skips writes to PageSetup properties that already hold
            ' the saved value. Restoration follows the same order as Save, with page breaks and
            ' comments last.
            If (Me.Worksheet.PageSetup.PrintGridlines <> Me._savedPrintGridLines) Then Me.Worksheet.PageSetup.PrintGridlines = Me._savedPrintGridLines
            If (Me.Worksheet.PageSetup.BlackAndWhite <> Me._savedPrintBlackAndWhite) Then Me.Worksheet.PageSetup.BlackAndWhite = Me._savedPrintBlackAndWhite
            If (Me.Worksheet.PageSetup.PrintTitleColumns <> Me._savedPrintTitleColumns) Then Me.Worksheet.PageSetup.PrintTitleColumns = Me._savedPrintTitleColumns
            If (Me.Worksheet.PageSetup.PrintTitleRows <> Me._savedPrintTitleRows) Then Me.Worksheet.PageSetup.PrintTitleRows = Me._savedPrintTitleRows
            If (Me.Worksheet.PageSetup.PrintErrors <> Me._savedPrintErrors) Then Me.Worksheet.PageSetup.PrintErrors = Me._savedPrintErrors
            If (Me.Worksheet.PageSetup.PrintHeadings <> Me._savedPrintHeadings) Then Me.Worksheet.PageSetup.PrintHeadings = Me._savedPrintHeadings

            Me.RestorePageBreaks()
            Me.RestoreCommentsVisibility()

        End Sub

    End Class
End Namespace
