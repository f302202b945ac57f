/*
 * Orders tombstone previews in memory by the field of one filter. Tombstones that have the field
 * come first, then all are ordered by that field's value, with the ascending flag passed to a
 * ThenBy extension. A tombstone without the field or its value sorts on null. A null sortFilter
 * returns the same list instance unchanged.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

namespace LorviLin.ContentRepository.Tombstone
{
    internal class TombstoneSorter
    {
        public static List<PreviewTombstone> Sort(List<PreviewTombstone> previewTombstones, IFilter sortFilter, bool ascending)
        {
            if (sortFilter == null)
            {
                return previewTombstones;
            }

            // The cast selects the private IEnumerable overload instead of calling this method
            // again.
            return Sort((IEnumerable<PreviewTombstone>)previewTombstones, sortFilter, ascending);
        }

        private static List<PreviewTombstone> Sort(IEnumerable<PreviewTombstone> previewTombstones, IFilter sortFilter, bool ascending)
        {
            // Under descending order true sorts first, so tombstones with the field come before
            // those without it.
            return previewTombstones.OrderByDescending(t => TombstoneHasSortingField(t, sortFilter))
                                    .ThenBy(t => FieldValue(t, sortFilter), ascending)
                                    .ToList();
        }

        private static bool TombstoneHasSortingField(TombstoneBase tombstone, IFilter sortFilter)
        {
            return tombstone.HasField(sortFilter.Field);
        }

        private static object FieldValue(TombstoneBase tombstone, IFilter sortFilter)
        {
            if (!TombstoneHasSortingField(tombstone, sortFilter))
            {
                return null;
            }

            // HasField can be true while Metadata lacks the key, and then null is returned.
            if (!tombstone.Metadata.TryGetValue(sortFilter.Field.Name, out object value))
            {
                return null;
            }

            return value;
        }
    }
}
