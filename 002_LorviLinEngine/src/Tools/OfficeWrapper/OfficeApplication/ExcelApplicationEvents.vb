Namespace Tools.OfficeWrapper.OfficeApplication
    ''' <summary>
    ''' The window and workbook events of Excel, handed on as plain objects.
    ''' </summary>
    Partial Friend Class ExcelApplication
        Public Sub AddWindowActivateHandler(action As Action(Of Object, Object)) Implements IOfficeApplication.AddWindowActivateHandler
            AddHandler _appXls.WindowActivate, Sub(wb, wn) action(wb, wn)
        End Sub

        Public Sub AddWindowDeactivateHandler(action As Action(Of Object, Object)) Implements IOfficeApplication.AddWindowDeactivateHandler
            AddHandler _appXls.WindowDeactivate, Sub(wb, wn) action(wb, wn)
        End Sub

        Public Sub AddDocCloseHandler(action As Action(Of Object)) Implements IOfficeApplication.AddDocCloseHandler
            AddHandler _appXls.WorkbookBeforeClose, Sub(wb As Microsoft.Office.Interop.Excel.Workbook, ByRef cancel As Boolean) action(wb)
        End Sub
    End Class
End Namespace
