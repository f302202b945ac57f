using System.Collections;

namespace LorviLin.Common.Collections
{
    /// <summary>
    /// The top node of a tree.
    /// </summary>
    public interface IRootNode<T> : ITreeNode<T> where T : IEnumerable
    {
        /// <summary>Brings the given node of this tree into view.</summary>
        void Show(ITreeNode<T> treeNode);
    }
}
