Imports Microsoft.Office.Interop

Namespace ImportExcel.Source
    Public Interface IChartOrSheetWrapper
        ''' <summary>Is the workbook protected with a password</summary>
        ReadOnly Property ProtectContents As Boolean

        ''' <summary>
        ''' Indicates whether an Excel worksheet workbook is protected with a password or not
        ''' </summary>
        ReadOnly Property ProtectionMode As Boolean

        ''' <summary>
        ''' Excel protects drawing objects apart from contents, so both flags are exposed.
        ''' </summary>
        ReadOnly Property ProtectDrawingObjects As Boolean

        ''' <summary>Represents the parent workbook</summary>
        ReadOnly Property Parent As Object

        ''' <summary>
        ''' Uses Excel's XlSheetVisibility, so the value can also be xlSheetVeryHidden, not only
        ''' visible or hidden.
        ''' </summary>
        Property Visible As MsExcel.XlSheetVisibility

        ReadOnly Property Name As String

        ReadOnly Property SheetId As String

        Sub Activate(ByVal chart As MsExcel.Chart)
        Sub Release()

    End Interface
End Namespace
