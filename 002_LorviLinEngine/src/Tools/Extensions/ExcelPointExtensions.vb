Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Excel

Namespace Tools.Extensions

Public Module ExcelPointExtensions

    ''' <summary>
    ''' Returns True if point has label, False or exception raised otherwise.
    ''' See issue http://download.microsoft.com/download/9/0/4/90402014-F8E2-497F-AE1F-8561C35EAFA2/476918F9-E2E4-4E3F-BB66-BC2B15E16D32.htm
    '''  PowerPoint 2007 sometime throw errors when activating the ribbon -> Try/Catch all the time
    ''' </summary>
    <Extension()>
    Public Function TrySaferHasDataLabel(point As Point) As Boolean
        ' Any exception gives False, so False does not prove that the point has no label.
        Try
            Return point.HasDataLabel
        Catch
            Return False
        End Try
    End Function

End Module
End Namespace
