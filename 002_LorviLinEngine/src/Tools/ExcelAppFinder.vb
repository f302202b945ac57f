Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication

Namespace Tools

''' <summary>
''' Finds the Excel instances running in the current session, as WordAppFinder and
''' PowerPointAppFinder do for their applications.
''' </summary>
Friend Class ExcelAppFinder

    Private Declare Function AccessibleObjectFromWindow Lib "Oleacc.dll" _
        (ByVal hwnd As Integer, ByVal dwObjectID As Integer, ByVal riid As Byte(), ByRef ptr As Microsoft.Office.Interop.Excel.Window) _
        As Integer

    ''' <summary>The Excel applications of the current session; instances that can't be reached are left out.</summary>
    Friend Shared Function GetExcelObjects() As List(Of Microsoft.Office.Interop.Excel.Application)
        Return OfficeProcesses.GetOfficeProcesses(OfficeAppType.Excel, False, True).
            Select(Function(p) Connect(p.MainWindowHandle.ToInt32())).
            Where(Function(a) a IsNot Nothing).ToList()
    End Function

    Friend Shared Function GetCurrentSessionApps() As List(Of IOfficeApplication)
        Return GetExcelObjects().Select(Function(a) CType(New ExcelApplication(a), IOfficeApplication)).ToList()
    End Function

    Public Shared Function Connect(hwnd As Integer) As Microsoft.Office.Interop.Excel.Application
        If hwnd = 0 Then Return Nothing
        ' The native object model is exposed by the "EXCEL7" workbook child window.
        Dim hwndChild As Integer = 0
        OfficeAppFinder.EnumChildWindows(hwnd, AddressOf EnumChildProc, hwndChild)
        If hwndChild = 0 Then Return Nothing
        Dim window As Microsoft.Office.Interop.Excel.Window = Nothing
        Try
            If AccessibleObjectFromWindow(hwndChild, OfficeAppFinder.OBJID_NATIVEOM, OfficeAppFinder.IID_IDispatch.ToByteArray(), window) < 0 Then Return Nothing
            Return window.Application
        Catch ex As Exception
            Log.Error("Connect to Excel App: failed to connect", ex)
            Return Nothing
        End Try
    End Function

    Private Shared Function EnumChildProc(ByVal hwndChild As Integer, ByRef lParam As Integer) As Boolean
        Return OfficeAppFinder.EnumChildProc(hwndChild, lParam, "EXCEL7")
    End Function

End Class

End Namespace
