Imports Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication

Namespace ExcelToolbox.Modeling.SmartTrack
    Partial Public Class SmartTrackTaskPaneWrapper

        ''' <summary>
        ''' A SmartTrack pane in each Excel window that shows it; its size and docking are kept in the
        ''' user settings when a window is left and when the pane is shown or hidden.
        ''' </summary>
        Public Sub New(application As Microsoft.Office.Interop.Excel.Application, customPanes As CustomTaskPaneCollection, hostForm As Tools.UI.WPFHostForm, title As String)
            MyBase.New(New ExcelApplication(application), customPanes, hostForm, title)
            _application.AddWindowDeactivateHandler(
                Sub(workbook, window) SaveOnWindowDeactivate(CType(workbook, Microsoft.Office.Interop.Excel.Workbook), CType(window, Microsoft.Office.Interop.Excel.Window)))
            AddHandler VisibilityChanged, AddressOf SaveOrLoadOnVisibilityChange
        End Sub
    End Class
End Namespace
