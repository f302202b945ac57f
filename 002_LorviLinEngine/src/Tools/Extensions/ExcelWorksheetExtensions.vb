Namespace Tools.Extensions
    Public Module ExcelWorksheetExtensions
        ''' <summary>
        ''' True when the sheet's cells or drawing objects are protected.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsProtected(worksheet As Microsoft.Office.Interop.Excel.Worksheet) As Boolean
            Return worksheet.ProtectContents OrElse worksheet.ProtectDrawingObjects
        End Function
    End Module
End Namespace
