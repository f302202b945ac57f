/*
 * The common base for tombstones. It keeps its own copy of the metadata dictionary and defines the
 * column names used as keys in it.
 */
using System;
using System.Collections.Generic;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    public abstract class TombstoneBase
    {
        public const string IdColumnName = "ID";
        public const string ShapeColumnName = "Shape";
        public const string ShapePreviewColumnName = "ShapePreview";
        public const string CreationDateColumnName = "CreationDate";
        internal const string CreationDateFriendlyName = "";
        public const string LastModificationDateColumnName = "LastModificationDate";
        internal const string LastModificationDateFriendlyName = "";
        public const string DatabaseColumnName = "Database";

        public Dictionary<string, object> Metadata { get; }

        protected TombstoneBase(Dictionary<string, object> metadata)
        {
            if (metadata == null)
            {
                throw new ArgumentNullException(nameof(metadata));
            }

            // Only the dictionary is copied, not its values, so adding or removing keys on either
            // side does not affect the other.
            Metadata = new Dictionary<string, object>(metadata);
        }

        public bool HasField(IField field)
        {
            // Metadata must hold a string under Database; a missing key throws
            // KeyNotFoundException and a non-string value throws InvalidCastException. The field
            // matches when its Databases contain that name.
            string database = (string)Metadata[DatabaseColumnName];
            bool hasDatabase = field.Databases.Contains(database);

            return hasDatabase;
        }
    }
}
