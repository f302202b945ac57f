Imports LorviLin.Common.Logging
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.OfficeWrapper
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication

Namespace Tools

''' <summary>
''' Finds the Excel instances running in the user's session, through the workbook window ("EXCEL7")
''' of each Excel process, as WordAppFinder and PowerPointAppFinder do for their applications.
''' </summary>
Friend Class ExcelAppFinder

    Private Declare Function AccessibleObjectFromWindow Lib "Oleacc.dll" _
        (ByVal hwnd As Integer, ByVal dwObjectID As Integer, ByVal riid As Byte(), ByRef ptr As Microsoft.Office.Interop.Excel.Window) _
        As Integer

    ''' <summary>
    ''' The Excel applications of the session; an instance that can't be reached is left out.
    ''' </summary>
    Friend Shared Function GetExcelObjects() As List(Of Microsoft.Office.Interop.Excel.Application)
        Return OfficeProcessesOfExcel().Select(Function(p) TryConnect(p)).Where(Function(a) a IsNot Nothing).ToList()
    End Function

    Friend Shared Function GetCurrentSessionApps() As List(Of OfficeApplication.IOfficeApplication)
        Return OfficeAppFinder.GetCurrentSessionAppsOfType(Enums.OfficeAppType.Excel, AddressOf GetExcelApp)
    End Function

    Private Shared Function OfficeProcessesOfExcel() As List(Of Process)
        Return Global.LorviLin.Common.Processes.OfficeProcesses.GetOfficeProcesses(Enums.OfficeAppType.Excel, False, True).ToList()
    End Function

    Private Shared Function TryConnect(excelProcess As Process) As Microsoft.Office.Interop.Excel.Application
        Try
            Return Connect(CInt(excelProcess.MainWindowHandle))
        Catch ex As Exception
            Log.Error("Connect to Excel App: failed to connect", ex)
            Return Nothing
        End Try
    End Function

    Private Shared Function GetExcelApp(excelProcess As Process) As OfficeApplication.IOfficeApplication
        Dim app = TryConnect(excelProcess)
        If app Is Nothing Then Return Nothing
        Return New ExcelApplication(app)
    End Function

    Private Shared Function Connect(hwnd As Integer) As Microsoft.Office.Interop.Excel.Application
        If hwnd = 0 Then Return Nothing
        Dim hwndChild As Integer = 0
        OfficeAppFinder.EnumChildWindows(hwnd, AddressOf EnumChildProc, hwndChild)
        If hwndChild = 0 Then Return Nothing

        Dim window As Microsoft.Office.Interop.Excel.Window = Nothing
        Dim rc As Integer = AccessibleObjectFromWindow(hwndChild, OfficeAppFinder.OBJID_NATIVEOM, OfficeAppFinder.IID_IDispatch.ToByteArray(), window)
        If rc < 0 OrElse window Is Nothing Then Return Nothing
        Return window.Application
    End Function

    Private Shared Function EnumChildProc(ByVal hwndChild As Integer, ByRef lParam As Integer) As Boolean
        Return OfficeAppFinder.EnumChildProc(hwndChild, lParam, "EXCEL7")
    End Function

End Class

End Namespace
