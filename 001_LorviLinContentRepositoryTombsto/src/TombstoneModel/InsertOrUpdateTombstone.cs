/*
 * Describes a tombstone row to insert when Id is null, or to update when Id has a value. It holds
 * user metadata with the system columns stripped, optional shape bytes and preview, and timestamps
 * taken at construction. ToDatabaseDictionnary adds back the columns a database write needs, and
 * GetMetadataForPreview adds the ones a preview shows.
 */
using System;
using System.Collections.Generic;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    public class InsertOrUpdateTombstone : TombstoneBase
    {
        public long? Id { get; }
        public (long?, string) Guid => (Id, DatabaseName);
        public string DatabaseName { get; }
        public byte[] PptShapeData { get; }
        public byte[] ShapePreview { get; }

        public InsertOrUpdateTombstone(long? id, string databaseName, Dictionary<string, object> metadata,
            byte[] pptShapeData, byte[] shapePreview)
            : base(metadata)
        {
            Id = id;
            DatabaseName = databaseName;
            // XOR: throws when exactly one of the two is null, so a tombstone carries both the
            // shape and its preview, or neither.
            if (pptShapeData == null ^ shapePreview == null)
            {
                throw new ArgumentException("The shape and shape preview must both be defined or both not defined");
            }

            PptShapeData = pptShapeData;
            ShapePreview = shapePreview;
            // The two stamps come from separate UtcNow reads, so they can differ slightly.
            CreationDate = DateTime.UtcNow;
            LastModificationDate = DateTime.UtcNow;
            // Works on the base class's copy, so the caller's dictionary keeps its entries.
            // Removing these keys also keeps the Add calls in the initializers below from hitting
            // a duplicate on them.
            ClearUneditableFields();
        }

        internal DateTime CreationDate { get; set; }
        internal DateTime LastModificationDate { get; }

        public Dictionary<string, object> GetMetadataForPreview()
        {
            // The collection initializer calls Add, which throws if the key is already present.
            // Database was removed at construction, so that key cannot clash.
            var metadataWithId = new Dictionary<string, object>(Metadata)
            {
                {CreationDateColumnName, CreationDate},
                {LastModificationDateColumnName, LastModificationDate},
                {DatabaseColumnName, DatabaseName}
            };

            return metadataWithId;
        }

        private void ClearUneditableFields()
        {
            Metadata.Remove(IdColumnName);
            Metadata.Remove(DatabaseColumnName);
            Metadata.Remove(LastModificationDateColumnName);
            Metadata.Remove(CreationDateColumnName);
        }

        internal Dictionary<string, object> ToDatabaseDictionnary()
        {
            // Id is always written, as null for a new row. Metadata must not hold Shape or
            // ShapePreview keys when shape data is present, because Add throws on a duplicate key.
            var dictionaryForDatabase = new Dictionary<string, object>(Metadata)
            {
                {IdColumnName, Id},
                {LastModificationDateColumnName, LastModificationDate}
            };

            if (PptShapeData != null && ShapePreview != null)
            {
                dictionaryForDatabase.Add(ShapeColumnName, PptShapeData);
                dictionaryForDatabase.Add(ShapePreviewColumnName, ShapePreview);
            }

            // The creation date is added only for a new row, so an update leaves the stored
            // creation date untouched.
            if (!Id.HasValue)
            {
                dictionaryForDatabase.Add(CreationDateColumnName, CreationDate);
            }

            return dictionaryForDatabase;
        }
    }
}
