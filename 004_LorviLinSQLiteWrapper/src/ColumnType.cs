namespace LorviLin.SQLiteWrapper
{
    /// <summary>
    /// Turned into an SQL type name by ToSQLString before use in schema statements.
    /// </summary>
    public enum ColumnType
    {
        Text,
        Boolean,
        Double,
        Date,
        Blob,
        IntegerID,
        TextID,
        Integer,
        Real,
        Guid,
        Long,
        MultiValuesText,
        DateTime,
        IntegerOrText,
        IntegerOrInfinity,
        // The same type under the lower-case name some callers use.
        text = Text
    }
}
