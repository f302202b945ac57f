/*
 * Describes one schema column: its field name, order, English label, type, optional dynamic format
 * and filter, edit, constraint and required flags. Initialize takes a DataRow, and ToDictionary
 * gives the model back as name-to-value pairs.
 */
using System.Collections.Generic;
using System.Data;

namespace LorviLin.SQLiteWrapper
{
    public interface IColumnModel
    {
        Dictionary<string, object> ToDictionary();
        string Field { get; set; }
        int OrderIndex { get; set; }
        string FriendlyNameEn { get; set; }
        ColumnType Type { get; }
        DynamicFormatType? DynamicFormat { get; }

        bool IsFilterField { get; }
        bool IsEditableField { get; }
        bool IsConstrained { get; }
        bool IsRequired { get; set; }
        void Initialize(DataRow row);
    }
}
