using System.IO;
using System.Linq;
using LorviLin.ContentRepository;
using Xunit;

namespace LorviLin.Tests.Tombstone
{
    /// <summary>
    /// A local copy of a database against its library copy.
    /// </summary>
    public class DatabaseSynchronizationTests
    {
        [Fact]
        public void KeepsOnlyTheNewestLocalVersionOnceItMatchesTheLibrary()
        {
            var local = TombstoneTestDatabases.NewFolder();
            var library = TombstoneTestDatabases.NewFolder();
            TombstoneTestDatabases.Create(Path.Combine(local, "Deals"), 1);
            TombstoneTestDatabases.Create(Path.Combine(local, "Deals"), 2);
            TombstoneTestDatabases.Create(Path.Combine(library, "Deals"), 2);

            ServiceProvider.UpdateLocalDatabase(new TestTombstoneDatabase("Deals", local, library));

            Assert.Equal(new[] { "2.sqlite" }, Directory.GetFiles(Path.Combine(local, "Deals")).Select(Path.GetFileName));
        }
    }
}
