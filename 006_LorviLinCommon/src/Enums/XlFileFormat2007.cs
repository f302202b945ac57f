namespace LorviLin.Common.Enums
{
    /// <summary>
    /// The Excel 2007 workbook format (.xlsx), as Excel numbers it in its file formats.
    /// </summary>
    public enum XlFileFormat2007
    {
        xlOpenXMLWorkbook = 51,
        xlDefaultFormat = xlOpenXMLWorkbook,
        xlsx = xlOpenXMLWorkbook
    }
}
