' Lets the user pick a cell range by selecting it in Excel while this form is open, then hands the
' address back to the RefEdit that opened it. While loaded, the form listens to the application's
' SheetSelectionChange event and rewrites txtAddress on each selection. It qualifies the address
' depending on whether the selection is on the sheet and workbook that were active at
' construction. Apply copies the text into the RefEdit and closes the form. Disposal asks the
' RefEdit to show its parent form again.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports LorviLin.Common.Language
Imports Jalbera.LorviLin.Excel.References
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.UI.RefGet
Public Class GetAddressForm

    Private ReadOnly _oRefEditControl As RefEdit
    ''' <summary>
    ''' Kept so UnSinkEvents removes the same delegate instance that SinkEvents added; a newly built
    ''' delegate would not match the registered handler.
    ''' </summary>
    Private _eventDelSheetSelectionChange As Microsoft.Office.Interop.Excel.AppEvents_SheetSelectionChangeEventHandler

    Private ReadOnly _initialSheet As Microsoft.Office.Interop.Excel.Worksheet
    Private ReadOnly _initialWb As Microsoft.Office.Interop.Excel.Workbook
    Private ReadOnly _appXls As Microsoft.Office.Interop.Excel.Application

    Public Sub New(ByRef refEditControl As RefEdit, ByRef oApp As Microsoft.Office.Interop.Excel.Application)

        ' This call is required by the Windows Form Designer.

        Dim currentCi As CultureInfo = Thread.CurrentThread.CurrentUICulture  ' get the current culture
        ' The UI culture is switched only around InitializeComponent so designer resources load in
        ' the LorviLin language, then restored for the rest of the thread.
        Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture

        InitializeComponent()
        Thread.CurrentThread.CurrentUICulture = currentCi


        ' Add any initialization after the InitializeComponent() call.

        Me._appXls = oApp

        ' When the active sheet is not a worksheet (for example a chart sheet), _initialSheet
        ' stays Nothing, so SelectionChange never takes its bare-address branch.
        If TypeOf Me._appXls.ActiveSheet Is Microsoft.Office.Interop.Excel.Worksheet Then
            _initialSheet = CType(Me._appXls.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        Else
            _initialSheet = Nothing
        End If
        _initialWb = Me._appXls.ActiveWorkbook

        Me._oRefEditControl = refEditControl

    End Sub

    Private Sub MeLoad() Handles Me.Load
        SinkEvents()
    End Sub
    Private Sub MeClosing() Handles Me.Closing
        UnSinkEvents()
    End Sub

    Private Sub BtnApplyClick() Handles btnState.Click
        Me._oRefEditControl.txtAddress.Text = Me.txtAddress.Text
        Me.Close()
    End Sub

    Private Sub MeDisposed() Handles Me.Disposed
        ' Runs once the form is closed, whether by Apply or Escape, so the parent form hidden by
        ' RefEdit comes back.
        Me._oRefEditControl.ShowParentForm()
    End Sub

    'PRI.SUB SinkEvents: Sink to apps events, SelectionChange writing each selected address
    Private Sub SinkEvents()

        Me._eventDelSheetSelectionChange = New Microsoft.Office.Interop.Excel.AppEvents_SheetSelectionChangeEventHandler(AddressOf SelectionChange)
        Dim applyEventInfo = New ComAwareEventInfo(GetType(Microsoft.Office.Interop.Excel.AppEvents_Event), "SheetSelectionChange")
        applyEventInfo.AddEventHandler(Me._appXls, Me._eventDelSheetSelectionChange)

    End Sub

    'PRI.SUB UnSinkEvents: Unsink from apps events
    Private Sub UnSinkEvents()

        Dim applyEventInfo = New ComAwareEventInfo(GetType(Microsoft.Office.Interop.Excel.AppEvents_Event), "SheetSelectionChange")
        applyEventInfo.RemoveEventHandler(Me._appXls, Me._eventDelSheetSelectionChange)

    End Sub

    Private Sub SelectionChange(ByVal sh As Object, ByVal target As Microsoft.Office.Interop.Excel.Range)
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = TryCast(sh, Microsoft.Office.Interop.Excel.Worksheet)
        If ws IsNot Nothing Then
            ' Any COM or late-bound failure while building the address is swallowed, leaving the
            ' previous text in place.
            Try
                If sh.Equals(Me._initialSheet) Then
                    WriteHeader(target.Address)
                    Me.Focus()
                    Exit Sub
                End If
                ' Example: selecting B2 on another sheet of the starting workbook gives the quoted
                ' sheet name followed by !$B$2. In any other workbook, [bookname] is added inside
                ' the quotes, with each apostrophe in the book name doubled.
                If sh.parent.Equals(Me._initialWb) Then
                    WriteHeader("'" & ws.NameFormulaCompatible & "'!" & target.Address)
                    Me.Focus()
                    Exit Sub
                End If
                WriteHeader("'[" & sh.parent.name.Replace("'", "''").ToString & "]" & ws.NameFormulaCompatible & "'!" & target.Address)
                Me.Focus()
            Catch
            End Try
        End If
    End Sub

    Private Sub WriteHeader(ByVal value As String)
        Me.txtAddress.Text = value
    End Sub

    ' PUB.SUB Form_KeyPress: run a specific action according to the key pressed
    Public Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If AscW(e.KeyChar) = 27 Then
            Me.Close()
        End If
    End Sub

End Class
End Namespace
