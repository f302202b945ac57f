Imports LorviLin.Engine.OfficeAddin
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
            Load(New ExcelAddIn.ThisAddIn(Application), "Microsoft.Excel.Workbook")
        End Sub
    End Class
End Namespace
