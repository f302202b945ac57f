' Wraps an Excel interop Application behind IOfficeApplication and returns its workbooks and
' windows as the engine's own wrapper types. The Office major version decides how windows are
' tracked. From version 15 on, the active Excel window gets its own ExcelWindow and is keyed by
' its handle. Below 15, or when there is no active window, a single ExcelApplicationWindow stands
' for the whole application, and every window maps to the same key 1. A shared flag is raised only
' while this code reads ActiveWindow, and CalledActiveWindowFromTheCode exposes it.
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.OfficeWrapper.OfficeApplication
    Partial Friend Class ExcelApplication
        Implements IOfficeApplication
        Private ReadOnly _appXls As Microsoft.Office.Interop.Excel.Application
        ''' <summary>
        ''' Shared by every instance, so it is one process-wide flag rather than one per wrapped
        ''' application. It is True only during a GetActiveWindow call.
        ''' </summary>
        Private Shared _calledActiveWindowFromTheCode As Boolean
        Public ReadOnly Property ApplicationType As OfficeAppType = OfficeAppType.Excel Implements IOfficeApplication.ApplicationType

        Public Sub New(application As Microsoft.Office.Interop.Excel.Application)
            _appXls = application
        End Sub

        Private ReadOnly Property CalledActiveWindowFromTheCode As Boolean Implements IOfficeApplication.CalledActiveWindowFromTheCode
            Get
                Return _calledActiveWindowFromTheCode
            End Get
        End Property

        Private Function GetActiveWindow() As Object Implements IOfficeApplication.GetActiveWindow
            Try
                ' The flag is raised before ActiveWindow is read. The Finally block lowers it even
                ' when the COM call throws, so it can never stay True.
                _calledActiveWindowFromTheCode = True
                Return _appXls.ActiveWindow
            Finally
                _calledActiveWindowFromTheCode = False
            End Try
        End Function

        Private Function IOfficeApplication_GetActiveWindowAsOfficeWindow() As OfficeWindow.IOfficeWindow Implements IOfficeApplication.GetActiveWindowAsOfficeWindow
            Dim wb = CType(GetActiveWindow(), Microsoft.Office.Interop.Excel.Window)
            ' Falls back to the application-level window when Excel reports no active window
            ' (Nothing) or when the version is below 15.
            If wb IsNot Nothing AndAlso SharedNeedToHandleWindowsSeparately() Then
                Return New OfficeWindow.ExcelWindow(wb)
            End If

            Return New OfficeWindow.ExcelApplicationWindow(_appXls)
        End Function

        Public Function GetDocuments() As IList(Of IOfficeDocumentWrapper) Implements IOfficeApplication.GetDocuments
            ' A new list of new wrappers is built on each call. Callers therefore get a snapshot
            ' and never share wrapper instances between calls.
            Dim wrappedWorkbooks = _appXls.Workbooks.ToList().
                Select(Function(w As Microsoft.Office.Interop.Excel.Workbook) New ExcelWorkbookWrapper(w)).
                Cast(Of IOfficeDocumentWrapper).
                ToList()
            Return wrappedWorkbooks
        End Function

        Public Function GetActiveDocument() As IOfficeDocumentWrapper Implements IOfficeApplication.GetActiveDocument
            ' No check for Nothing is made. The wrapper receives whatever ActiveWorkbook returns,
            ' including when no workbook is open.
            Dim wb = _appXls.ActiveWorkbook
            Dim wbWrapped = New ExcelWorkbookWrapper(wb)
            Return wbWrapped
        End Function

        Public Function CountWindows(doc As Object) As Integer Implements IOfficeApplication.CountWindows
            ' The argument must be an Excel Workbook, or CType throws InvalidCastException.
            Dim wb = CType(doc, Microsoft.Office.Interop.Excel.Workbook)

            Return wb.Windows.Count
        End Function

        Private Function IOfficeApplication_GetDocumentsCount() As Integer Implements IOfficeApplication.GetDocumentsCount
            Return _appXls.Workbooks.Count
        End Function

        Private Function IOfficeApplication_GetWindowsCount() As Integer Implements IOfficeApplication.GetWindowsCount
            Return _appXls.Windows.Count
        End Function

        Private Function IOfficeApplication_GetWindowToKeyDelegate() As Func(Of Object, Object) Implements IOfficeApplication.GetWindowToKeyDelegate
            ' Gives callers a key function that takes plain Object and casts it to an Excel Window
            ' internally. This keeps Excel types out of the caller's code.
            Return Function(obj) WindowToKey(CType(obj, Microsoft.Office.Interop.Excel.Window))
        End Function

        ''' <summary>
        ''' Worked case: on version 16, two windows give two distinct handle keys. On version 14
        ''' both give the boxed integer 1, so they collapse into a single entry wherever keys are
        ''' compared.
        ''' </summary>
        Public Shared Function WindowToKey(window As Microsoft.Office.Interop.Excel.Window) As Object
            If SharedNeedToHandleWindowsSeparately Then
                Return window.BackwardCompatibleHwnd()
            End If

            Return 1
        End Function

        Private Function IOfficeApplication_NeedToHandleWindowsSeparately() As Boolean Implements IOfficeApplication.NeedToHandleWindowsSeparately
            Return SharedNeedToHandleWindowsSeparately()
        End Function

        Private Shared Function SharedNeedToHandleWindowsSeparately() As Boolean
            ' The version-15 threshold is the only switch between per-window and per-application
            ' handling in this class.
            Return OfficeVersionHelper.GetMajorVersionNumber() >= 15
        End Function

        ''' <summary>
        ''' Always False for Excel.
        ''' </summary>
        Public Function OnDocCloseRemovePanes() As Boolean Implements IOfficeApplication.OnDocCloseRemovePanes
            Return False
        End Function

        Public Sub Quit() Implements IOfficeApplication.Quit
            _appXls.Quit()
        End Sub
    End Class
End Namespace
