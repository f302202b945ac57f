using System.Collections;

namespace LorviLin.Common.Collections
{
    /// <summary>
    /// The top node of a tree.
    /// </summary>
    public interface IRootNode<out T> : ITreeNode<T> where T : IEnumerable
    {
    }
}
