using System.Collections.Generic;
using LorviLin.SQLiteWrapper;

namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// A field of one database. FieldNames maps each database name to the field's name there;
    /// the field's own database is entered at construction.
    /// </summary>
    public class Field : IField
    {
        public string Name { get; set; }
        public string FriendlyName { get; set; }
        public FieldType Type { get; set; }
        public bool IsRequired { get; set; }
        public bool IsEditable { get; set; }
        public bool IsFilterable { get; set; }
        public int OrderIndex { get; }
        public IDictionary<string, string> FieldNames { get; } = new Dictionary<string, string>();
        public ICollection<string> Databases => FieldNames.Keys;

        /// <summary>
        /// Used by the schema file readers, which set the members one by one.
        /// </summary>
        public Field()
        {
        }

        public Field(string name, string friendlyName, FieldType type, bool isRequired, bool isEditable, bool isFilterable, string database)
        {
            Name = name;
            FriendlyName = friendlyName;
            Type = type;
            IsRequired = isRequired;
            IsEditable = isEditable;
            IsFilterable = isFilterable;
            FieldNames[database] = name;
        }

        /// <summary>
        /// Reads a column of the schema table: a text column with IsConstrained is a
        /// ConstrainedText field, one with a dynamic format an ImagePath field.
        /// </summary>
        internal Field(IColumnModel columnModel, string database)
            : this(columnModel.Field, columnModel.FriendlyNameEn, ToFieldType(columnModel), columnModel.IsRequired, columnModel.IsEditableField, columnModel.IsFilterField, database)
        {
            OrderIndex = columnModel.OrderIndex;
        }

        private static FieldType ToFieldType(IColumnModel columnModel)
        {
            switch (columnModel.Type)
            {
                case ColumnType.Text:
                    return columnModel.DynamicFormat != null ? FieldType.ImagePath
                         : columnModel.IsConstrained ? FieldType.ConstrainedText : FieldType.Text;
                case ColumnType.Boolean:
                    return FieldType.Boolean;
                case ColumnType.Date:
                case ColumnType.DateTime:
                    return FieldType.Date;
                case ColumnType.Real:
                case ColumnType.Double:
                    return FieldType.Double;
                default:
                    return FieldType.Unsupported;
            }
        }
    }
}
