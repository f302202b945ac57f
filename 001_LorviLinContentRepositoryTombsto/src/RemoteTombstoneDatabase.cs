/*
 * Identifies a tombstone database by a name and an IFolder, with value equality. Two instances are
 * equal when they have the same runtime type, equal names under string == and folders that
 * Folder.Equals reports equal.
 */
using System;
using LorviLin.Common.FileOrFolder;

namespace LorviLin.ContentRepository.Tombstone
{
    public sealed class RemoteTombstoneDatabase
    {
        public readonly string Name;
        public readonly IFolder Folder;

        public RemoteTombstoneDatabase(string name, IFolder folder)
        {
            Name = name;
            Folder = folder;
        }

        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            return obj.GetType() == GetType() && Equals((RemoteTombstoneDatabase) obj);
        }

        public override int GetHashCode()
        {
            // The hash is taken from the "TypeName(Name, Folder)" text that ToString builds, so it
            // depends on both Name and Folder.ToString().
            return ToString().GetHashCode();
        }

        public override string ToString()
        {
            return $"{GetType().Name}({Name}, {Folder})";
        }

        private bool Equals(RemoteTombstoneDatabase other)
        {
            return other.Name == Name && Folder.Equals(other.Folder);
        }
    }
}
