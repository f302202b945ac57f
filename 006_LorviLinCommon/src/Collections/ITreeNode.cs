using System.Collections;

namespace LorviLin.Common.Collections
{
    /// <summary>
    /// A node of a tree shown in a tree view: its parent (none for the root) and its children.
    /// </summary>
    public interface ITreeNode<out T> where T : IEnumerable
    {
        ITreeNode<T> ParentNode { get; }
        T Children { get; }
    }
}
