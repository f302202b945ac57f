/*
 * Looks fields and filters up by name: GetByName throws unless exactly one field matches, and
 * GetByNameOrNull returns null when none match but throws on several.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone
{
	internal static class FieldListExtensions
	{
		public static IField GetByName(this IEnumerable<IField> fields, string name)
		{
			return fields.Single(f => f.Name == name);
		}

		public static IFilter GetByNameOrNull(this IEnumerable<IFilter> filters, string name)
		{
			return filters.SingleOrDefault(f => f.Field.Name == name);
		}
	}
}
