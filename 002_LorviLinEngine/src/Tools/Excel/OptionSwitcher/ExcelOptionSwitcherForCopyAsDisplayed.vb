' Switches a worksheet's on-screen display to a plain look for copying as displayed, then restores
' it. Save records gridlines, background error checking, page-break display and the window view.
' Switch turns off gridlines, error checking, page breaks and comments and forces normal view.
' Restore sets back only the values that now differ from the saved ones.
Imports Microsoft.Office.Interop

Namespace Tools.Excel.OptionSwitcher
    Public Class ExcelOptionSwitcherForCopyAsDisplayed
        Inherits ExcelOptionSwitcherBase

        Private ReadOnly _window As MsExcel.Window

        Private _savedDisplayGridLines As Boolean
        Private _savedErrOptions As MsExcel.ErrorCheckingOptions
        Private _savedBackgroundErrorChecking As Boolean
        Private _savedView As MsExcel.XlWindowView


        Public Sub New(appXls As MsExcel.Application, worksheet As MsExcel.Worksheet, window As MsExcel.Window)
            MyBase.New(appXls, worksheet)
            Me._window = window
        End Sub

        Public Overrides Sub Save()
            ' Activating the sheet first makes the window's settings, such as gridlines and view,
            ' refer to this worksheet before they are read.
            Me.Worksheet.Activate()

            Me._savedDisplayGridLines = Me._window.DisplayGridlines
            ' Keeps a reference to the options object itself; only its BackgroundChecking value is
            ' saved here and compared later in Restore.
            Me._savedErrOptions = Me.AppXls.ErrorCheckingOptions
            Me._savedBackgroundErrorChecking = Me._savedErrOptions.BackgroundChecking

            Me.SaveDisplayPageBreaks()
            Me._savedView = Me._window.View

        End Sub

        Public Overrides Sub Switch()
            If (Me._window.DisplayGridlines) Then Me._window.DisplayGridlines = False
            If (Me.AppXls.ErrorCheckingOptions.BackgroundChecking) Then Me.AppXls.ErrorCheckingOptions.BackgroundChecking = False

            Me.HidePageBreaks()
            Me.HideComments()

            ' Decides by the view recorded in Save rather than the current one, so Save must
            ' already have run.
            If (Me._savedView <> MsExcel.XlWindowView.xlNormalView) Then Me._window.View = MsExcel.XlWindowView.xlNormalView

        End Sub

        Public Overrides Sub Restore()
            If (Me._window.DisplayGridlines <> Me._savedDisplayGridLines) Then Me._window.DisplayGridlines = Me._savedDisplayGridLines
            If (Me.AppXls.ErrorCheckingOptions.BackgroundChecking <> Me._savedBackgroundErrorChecking) Then Me.AppXls.ErrorCheckingOptions.BackgroundChecking = Me._savedBackgroundErrorChecking

            Me.RestorePageBreaks()
            Me.RestoreCommentsVisibility()

            If (Me._window.View <> Me._savedView) Then Me._window.View = Me._savedView
        End Sub

    End Class
End Namespace
