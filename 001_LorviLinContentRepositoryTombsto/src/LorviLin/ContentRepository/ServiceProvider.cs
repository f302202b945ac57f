/*
 * Builds a composite tombstone service. Each database is resolved through
 * DatabaseManager.GetLocalDatabase, and its FullName is wrapped in an SQLite content provider; the
 * list is built once. UpdateLocalDatabase forwards directly to DatabaseManager.
 */
using System.Collections.Generic;
using System.Linq;
using LorviLin.ContentRepository.DatabaseSynchronization;
using LorviLin.ContentRepository.Tombstone;
using LorviLin.ContentRepository.Tombstone.Services;

namespace LorviLin.ContentRepository
{
	public static class ServiceProvider
	{
		public static ICompositeContentProviderService GetTombstoneService(IEnumerable<ITombstoneDatabase> databases)
		{
			return new CompositeContentProviderService(databases.Select(DatabaseManager.GetLocalDatabase)
																.Select(database => new SQLiteContentProviderService(database.FullName))
																.Cast<IContentProvider>()
																.ToList());
		}

		public static void UpdateLocalDatabase(ITombstoneDatabase database) => DatabaseManager.UpdateLocalDatabase(database);
	}
}
