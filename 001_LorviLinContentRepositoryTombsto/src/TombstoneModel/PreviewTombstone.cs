/*
 * A read-side view of a tombstone, holding its identifier, metadata, preview image and last
 * modification date.
 */
using System;
using System.Collections.Generic;

namespace LorviLin.ContentRepository.Tombstone.TombstoneModel
{
    public class PreviewTombstone : TombstoneBase
    {
        public ITombstoneID Id { get; }
        public DateTime LastModificationDate { get; }
        public byte[] ShapePreview { get; }

        internal PreviewTombstone(ITombstoneID id, Dictionary<string, object> orderedFiltersMetadata,
            byte[] shapePreview, DateTime lastModificationDate)
            : base(orderedFiltersMetadata)
        {
            Id = id;
            LastModificationDate = lastModificationDate;
            ShapePreview = shapePreview;
        }

        /// <summary>
        /// Needs a saved tombstone: Id must have a value and ShapePreview must not be null, or
        /// ArgumentNullException is thrown. LastModificationDate is not assigned here and stays
        /// default(DateTime); the date is held in Metadata instead.
        /// </summary>
        public PreviewTombstone(InsertOrUpdateTombstone tombstone)
            : base(tombstone.GetMetadataForPreview())
        {
            if (!tombstone.Id.HasValue)
            {
                throw new ArgumentNullException(nameof(tombstone.Id));
            }

            // The numeric id becomes text, so 42 becomes "42", paired with the database name.
            Id = new TombstoneID(tombstone.Id.ToString(), tombstone.DatabaseName);
            ShapePreview = tombstone.ShapePreview ?? throw new ArgumentNullException();
        }
    }
}
