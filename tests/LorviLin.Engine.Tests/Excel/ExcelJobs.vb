Imports LorviLin.Engine.OfficeAddin
Imports Microsoft.Office.Tools
Imports MsExcel = Microsoft.Office.Interop.Excel

Namespace Excel
    ''' <summary>
    ''' The Excel add-in loaded in a stand-in Excel as VSTO loads it (startup, ribbon XML, onLoad),
    ''' with a workbook whose first sheet the jobs work on, tried at the engine members the ribbon calls.
    ''' </summary>
    Public MustInherit Class ExcelJobs
        Protected ReadOnly Application As New MsExcel.Application()
        Protected ReadOnly Workbook As MsExcel.Workbook
        Protected ReadOnly Sheet As MsExcel.Worksheet

        Protected Sub New()
            Workbook = Application.Workbooks.Add()
            Sheet = CType(Workbook.Worksheets(1), MsExcel.Worksheet)
            Config.LocalSettings.UserSettings.Instance.TargetEnvironment = LorviLin.Common.Config.TargetEnvironment.Local
            Dim addIn As New ExcelAddIn.ThisAddIn(Application)
            Dim ribbon = addIn.GetRibbonExtensibility()
            Dim ribbonXml = System.Xml.Linq.XDocument.Parse(ribbon.GetCustomUI("Microsoft.Excel.Workbook"))
            addIn.OnStartup()
            ribbon.GetType().GetMethod(ribbonXml.Root.Attribute("onLoad").Value).Invoke(ribbon, {New LoadedRibbonUI()})
        End Sub
    End Class
End Namespace
