/*
 * Immutable pair of a string Id and a Database string, both fixed by the constructor.
 */
namespace LorviLin.ContentRepository.Tombstone
{
    public class TombstoneID : ITombstoneID
    {
        public TombstoneID(string id, string database)
        {
            Id = id;
            Database = database;
        }

        public string Id { get; }
        public string Database { get; }
    }
}
