namespace LorviLin.Common.Attributes
{
    /// <summary>
    /// Every member has an explicit value, so reordering members does not change their numbers.
    /// </summary>
    public enum Method
    {
        XML = 0,
        JSON = 1,
        Binary = 2,
        AdHoc = 3,
        Csv = 4,
        UI = 5,
        Get = 6,
        SQLite = 7,
        ExcelAddin = 8,
        Write = 9,
        Serialize = 10,
    }
}
