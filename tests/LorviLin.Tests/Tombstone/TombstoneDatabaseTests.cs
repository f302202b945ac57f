using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.ContentRepository;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone;
using LorviLin.ContentRepository.Tombstone.Services;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;
using Xunit;

namespace LorviLin.Tests.Tombstone
{
    /// <summary>
    /// A deal database on SQLite, reached as the add-in reaches it: through ServiceProvider.
    /// </summary>
    public class TombstoneDatabaseTests
    {
        private static readonly byte[] Shape = { 1, 2, 3 };
        private readonly ICompositeContentProviderService _service;

        public TombstoneDatabaseTests()
        {
            var localFolder = TombstoneTestDatabases.NewFolder();
            TombstoneTestDatabases.Create(Path.Combine(localFolder, "Deals"), 1);
            _service = ServiceProvider.GetTombstoneService(new[] { new TestTombstoneDatabase("Deals", localFolder) });
            _service.AddNewField("Sector", FieldType.ConstrainedText, true, null);
            _service.AddNewField("Amount", FieldType.Double, false, null);
            _service.AddNewField("Closing", FieldType.Date, false, null);
            _service.AddNewField("Listed", FieldType.Boolean, false, null);
            _service.InsertOrUpdateTombstonesAsync(new List<InsertOrUpdateTombstone>
            {
                Tombstone(null, "Alpha", "Bank", 10, new DateTime(2020, 1, 1), true),
                Tombstone(null, "Beta", "Energy", 30, new DateTime(2021, 6, 1), false),
                Tombstone(null, "Gamma", "Bank", 20, new DateTime(2022, 3, 1), false),
            }).Wait();
        }

        private static InsertOrUpdateTombstone Tombstone(long? id, string name, string sector, double amount, DateTime closing, bool listed)
        {
            var metadata = new Dictionary<string, object>
            {
                { "Nom", name }, { "Date", closing }, { "Sector", sector }, { "Amount", amount }, { "Closing", closing }, { "Listed", listed }
            };
            return new InsertOrUpdateTombstone(id, "Deals", metadata, Shape, Shape);
        }

        private async Task<List<string>> SearchAsync(string fieldName, object filteredValues, string searchString = null)
        {
            var filters = new List<IFilter>();
            if (fieldName != null)
            {
                var filter = (await _service.GetOrderedFiltersAsync(null)).Single(f => f.Field.Name == fieldName);
                filter.FilteredValues = new FilteredValues(filteredValues);
                filters.Add(filter);
            }
            return (await _service.SearchAndFilterGetPreviewsAsync(filters, searchString)).Select(t => (string)t.Metadata["Nom"]).ToList();
        }

        [Fact]
        public async Task InsertsUpdatesAndDeletesTombstones()
        {
            Assert.Equal(3, await _service.SearchAndFilterGetResultCountAsync(null, null));

            var gamma = (await _service.SearchAndFilterGetPreviewsAsync(null, "Gamma")).Single();
            await _service.InsertOrUpdateTombstonesAsync(new List<InsertOrUpdateTombstone>
            {
                Tombstone(long.Parse(gamma.Id.Id), "Gamma", "Energy", 25, new DateTime(2022, 3, 1), true)
            });
            var updated = await _service.GetPreviewFromIDAsync(gamma.Id);
            Assert.Equal("Energy", updated.Metadata["Sector"]);
            Assert.Equal(25.0, updated.Metadata["Amount"]);

            _service.DeleteTombstone(gamma.Id);
            Assert.Equal(2, await _service.SearchAndFilterGetResultCountAsync(null, null));
        }

        [Fact]
        public async Task FiltersByEachKindOfField()
        {
            Assert.Equal(new[] { "Alpha", "Gamma" }, await SearchAsync("Sector", new List<string> { "Bank" }));
            Assert.Equal(new[] { "Beta", "Gamma" }, await SearchAsync("Amount", Tuple.Create(15.0, 30.0)));
            Assert.Equal(new[] { "Alpha" }, await SearchAsync("Closing", Tuple.Create(new DateTime(2019, 1, 1), new DateTime(2020, 12, 31))));
            Assert.Equal(new[] { "Alpha" }, await SearchAsync("Listed", new List<bool> { true }));
            Assert.Empty(await SearchAsync("Database", new List<string> { "Other" }));
            Assert.Equal(new[] { "Beta" }, await SearchAsync(null, null, "bet"));
        }

        [Fact]
        public async Task SortsByAField()
        {
            var amount = (await _service.GetOrderedFiltersAsync(null)).Single(f => f.Field.Name == "Amount");
            var sorted = await _service.SearchAndFilterGetPreviewsAsync(null, null, null, amount, false);
            Assert.Equal(new[] { "Beta", "Gamma", "Alpha" }, sorted.Select(t => t.Metadata["Nom"]));
        }

        [Fact]
        public async Task RefusesATombstoneWithoutItsRequiredFields()
        {
            var withoutSector = Tombstone(null, "Delta", null, 5, DateTime.Today, false);
            await Assert.ThrowsAsync<MissingRequiredFieldsException>(() => _service.InsertOrUpdateTombstonesAsync(new List<InsertOrUpdateTombstone> { withoutSector }));
            Assert.Equal(3, await _service.SearchAndFilterGetResultCountAsync(null, null));
        }

        [Fact]
        public void RefusesAFieldNamedLikeABuiltInOne()
        {
            Assert.True(_service.HasConflictingField(new FieldID("Creation date", FieldType.Date), null).Item1);
            Assert.False(_service.HasConflictingField(new FieldID("Buyer", FieldType.Text), null).Item1);
        }
    }
}
