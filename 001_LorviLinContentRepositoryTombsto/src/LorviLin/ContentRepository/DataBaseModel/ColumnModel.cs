/*
 * Describes one column of the legacy tombstones SQLite model and converts it to and from storage.
 * A column is either built from an IField, which maps its FieldType to a ColumnType and a dynamic
 * format, or created empty and then filled from a DataRow by Initialize. ToDictionary writes the
 * properties by name and stores Type and DynamicFormat as strings, which Initialize parses back.
 * Both conversions therefore have to stay in step.
 */
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using LorviLin.Common.Attributes;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.SQLiteWrapper;

namespace LorviLin.ContentRepository.DataBaseModel
{
    [System.Serializable]
    [SerializedIn("Legacy Tombstones Database Model", Method.SQLite, "")]
    [Legacy]
    internal class ColumnModel : IColumnModel
    {
        #region Properties
        public string Field { get; set; }
        public bool IsFilterField { get; set; }
        public bool IsEditableField { get; set; }
        public int OrderIndex { get; set; }
        public string FriendlyNameEn { get; set; }
        public ColumnType Type { get; set; }
        public DynamicFormatType? DynamicFormat { get; set; }
        public bool IsConstrained { get; set; }
        public bool IsRequired { get; set; }
        #endregion
        #region Constructors
        /// <summary>
        /// ConstrainedText and ImagePath are both stored as Text. IsConstrained is true only for
        /// ConstrainedText, and only ImagePath gets the Image dynamic format. Unsupported or
        /// unknown field types throw inside the mapping before any property is set.
        /// </summary>
        public ColumnModel(IField field, bool isFilterField, int orderIndex)
            : this(field.Name, isFilterField, field.IsEditable, orderIndex, field.FriendlyName, FieldTypeToColumnType(field.Type), field.Type == FieldType.ConstrainedText, field.IsRequired, FieldTypeToDynamicFormat(field.Type)) {}

        /// <summary>
        /// Several field types share ColumnType.Text, so a stored column's Type alone cannot
        /// recover the original FieldType.
        /// </summary>
        private static ColumnType FieldTypeToColumnType(FieldType type)
        {
            switch (type)
            {
                case FieldType.Text:
                    return ColumnType.Text;
                case FieldType.Boolean:
                    return ColumnType.Boolean;
                case FieldType.Date:
                    return ColumnType.Date;
                case FieldType.ConstrainedText:
                    return ColumnType.Text;
                case FieldType.Double:
                    return ColumnType.Real;
                case FieldType.ImagePath:
                    return ColumnType.Text;
                case FieldType.Unsupported:
                    throw new System.ArgumentOutOfRangeException(nameof(type), "not supported");
                default:
                    throw new System.ComponentModel.InvalidEnumArgumentException("unknown FieldType");
            }
        }

        /// <summary>
        /// Image for ImagePath and null for every other field type.
        /// </summary>
        private static DynamicFormatType? FieldTypeToDynamicFormat(FieldType type)
        {
            return type == FieldType.ImagePath
                       ? (DynamicFormatType?)DynamicFormatType.Image
                       : null;
        }

        public ColumnModel(string field, bool isFilterField, bool isEditableField, int orderIndex, string friendlyNameEn, ColumnType type, bool isConstrained, bool isRequired, DynamicFormatType? dynamicFormat = null)
        {
            Field = field;
            IsFilterField = isFilterField;
            IsEditableField = isEditableField;
            OrderIndex = orderIndex;
            FriendlyNameEn = friendlyNameEn;
            Type = type;
            IsConstrained = isConstrained;
            IsRequired = isRequired;
            DynamicFormat = dynamicFormat;
        }

        /// <summary>
        /// Keys match the property names. Type goes through ToSQLString, which
        /// ColumnTypeDescriptionToColumnType inverts, and a null DynamicFormat is stored as null,
        /// which Initialize reads back as no format.
        /// </summary>
        Dictionary<string, object> IColumnModel.ToDictionary()
        {
            return new Dictionary<string, object>
            {
                {"Field", Field},
                {"IsFilterField", IsFilterField},
                {"IsEditableField", IsEditableField},
                {"OrderIndex", OrderIndex},
                {"FriendlyNameEn", FriendlyNameEn},
                {"Type", Type.ToSQLString()},
                {"IsConstrained", IsConstrained},
                {"IsRequired", IsRequired },
                {"DynamicFormat", DynamicFormat?.ToFormatString() }
            };
        }
        
        /// <summary>
        /// Leaves every property at its default until IColumnModel.Initialize fills them from a
        /// row.
        /// </summary>
        public ColumnModel()
        {
            
        }
        #endregion

        /// <summary>
        /// Reads by position, not by name, so the row must hold Field, IsFilterField, OrderIndex,
        /// FriendlyNameEn, Type, IsConstrained, IsRequired, IsEditableField and DynamicFormat in
        /// that order. This differs from ToDictionary's key order. A value of the wrong type in any
        /// slot throws InvalidCastException.
        /// </summary>
        void IColumnModel.Initialize(DataRow row)
        {
            Field = (string)row.ItemArray[0];
            IsFilterField = (bool)row.ItemArray[1];
            // The boxed value is unboxed as long first, because an unbox must name the exact boxed
            // type and a direct (int) cast would throw; the narrowing to int comes after.
            OrderIndex = (int)(long)row.ItemArray[2];
            FriendlyNameEn = (string)row.ItemArray[3];
            Type = ColumnTypeDescriptionToColumnType((string)row.ItemArray[4]);
            IsConstrained = (bool)row.ItemArray[5];
            IsRequired = (bool)row.ItemArray[6];
            IsEditableField = (bool) row.ItemArray[7];
            // The as cast turns DBNull or any other non-string into null, and null, like an empty
            // string, yields no dynamic format.
            DynamicFormat = DynamicFormatDescriptionToDynamicFormat(row.ItemArray[8] as string);
        }

        /// <summary>
        /// Inverse of ToSQLString. It also accepts Guid, Long, MultiValuesText and the types of the
        /// default columns, which FieldTypeToColumnType never produces. Any unknown text throws
        /// ArgumentException.
        /// </summary>
        private ColumnType ColumnTypeDescriptionToColumnType(string columnTypeDescription)
        {
            if (columnTypeDescription == ColumnType.Guid.ToSQLString())
            {
                return ColumnType.Guid;
            }

            if (columnTypeDescription == ColumnType.Long.ToSQLString())
            {
                return ColumnType.Long;
            }
            
            if (columnTypeDescription == ColumnType.Text.ToSQLString())
            {
                return ColumnType.Text;
            }
            if (columnTypeDescription == ColumnType.Boolean.ToSQLString())
            {
                return ColumnType.Boolean;
            }
            if (columnTypeDescription == ColumnType.Real.ToSQLString())
            {
                return ColumnType.Real;
            }
            if (columnTypeDescription == ColumnType.Date.ToSQLString())
            {
                return ColumnType.Date;
            }
            if (columnTypeDescription == ColumnType.MultiValuesText.ToSQLString())
            {
                return ColumnType.MultiValuesText;
            }
            if (columnTypeDescription == ColumnType.DateTime.ToSQLString())
            {
                return ColumnType.DateTime;
            }
            if (columnTypeDescription == ColumnType.Integer.ToSQLString())
            {
                return ColumnType.Integer;
            }
            if (columnTypeDescription == ColumnType.Blob.ToSQLString())
            {
                return ColumnType.Blob;
            }
            throw new System.ArgumentException("unknown Column Type");
        }

        /// <summary>
        /// Accepts only the Image format string. Null or empty gives null, and anything else throws
        /// ArgumentException.
        /// </summary>
        private DynamicFormatType? DynamicFormatDescriptionToDynamicFormat(string dynamicFormatDescription)
        {
            if (string.IsNullOrEmpty(dynamicFormatDescription)) return null;
            if (dynamicFormatDescription == DynamicFormatType.Image.ToFormatString())
            {
                return DynamicFormatType.Image;
            }
            throw new System.ArgumentException("unknown Dynamic Format");
        }
    }
}
