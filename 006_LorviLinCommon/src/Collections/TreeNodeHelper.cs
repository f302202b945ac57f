/*
 * Locates nodes in a tree of ITreeNode objects. It finds the index path from a root to a given
 * node by depth-first search, and walks parent links to reach the root or measure depth. A path
 * lists, from the top level down, each node's position among those of its parent's children that
 * are themselves tree nodes.
 */
using System.Collections;
using System.Linq;

namespace LorviLin.Common.Collections
{
    public static class TreeNodeHelper
    {
        /// <summary>
        /// Matches by reference. The root itself is never compared, so passing the root returns
        /// null, as does a node that is not found. Example: root has children A and B, and B has C
        /// and D; searching for D pops B before A (stack order) and returns path [1, 1].
        /// </summary>
        public static NodePath GetTreeNodePath(this ITreeNode<IEnumerable> nodeToFind,
            ITreeNode<IEnumerable> rootNode)
        {
            var stack = new System.Collections.Generic.Stack<NodeInformation>();
            stack.Push(new NodeInformation(rootNode));

            NodePath nodePath = null;
            while (stack.Any() && nodePath == null)
            {
                var currentNodeInformation = stack.Pop();

                // Only children that are tree nodes get an index, because SubNodes filters with
                // OfType; other items are skipped without counting.
                int indexAtNodeLevel = 0;
                foreach (var node in currentNodeInformation.SubNodes)
                {
                    var nodeInformation = new NodeInformation(node, currentNodeInformation, indexAtNodeLevel);
                    if (node == nodeToFind)
                    {
                        nodePath = nodeInformation.GetPathFromRoot();
                        break;
                    }

                    stack.Push(nodeInformation);
                    indexAtNodeLevel++;
                }
            }

            return nodePath;
        }

        /// <summary>
        /// The node must have an IRootNode ancestor; otherwise the loop reaches a null parent and
        /// throws.
        /// </summary>
        public static IRootNode<T> GetRootNode<T>(this ITreeNode<T> treeNode) where T : IEnumerable
        {
            while (!(treeNode is IRootNode<T>))
            {
                treeNode = treeNode.ParentNode;
            }

            return (IRootNode<T>)treeNode;
        }

        /// <summary>
        /// A root returns 0, and a direct child of the root returns 1.
        /// </summary>
        public static int GetDepth<T>(this ITreeNode<T> treeNode) where T : IEnumerable
        {
            int depth = 0;
            while (!(treeNode is IRootNode<T>))
            {
                treeNode = treeNode.ParentNode;
                depth++;
            }

            return depth;
        }

        private class NodeInformation
        {
            private readonly ITreeNode<IEnumerable> _node;
            private readonly NodeInformation _parentNode;
            private readonly int _indexAtNodeLevel;

            public NodeInformation(ITreeNode<IEnumerable> node, NodeInformation parentNode = null, int indexAtNodeLevel = 0)
            {
                _node = node;
                _parentNode = parentNode;
                _indexAtNodeLevel = indexAtNodeLevel;
            }

            public System.Collections.Generic.IEnumerable<ITreeNode<IEnumerable>> SubNodes =>
                _node.Children?.OfType<ITreeNode<IEnumerable>>() ?? System.Linq.Enumerable.Empty<ITreeNode<IEnumerable>>();

            public NodePath GetPathFromRoot()
            {
                var path = new System.Collections.Generic.List<int>
                {
                    _indexAtNodeLevel
                };

                // Stops before the root's own entry, so a direct child of the root yields a
                // one-element path.
                for (var parent = _parentNode; !parent.IsRoot(); parent = parent._parentNode)
                {
                    path.Add(parent._indexAtNodeLevel);
                }

                path.Reverse();

                return new NodePath(path);
            }

            private bool IsRoot()
            {
                return _parentNode == null;
            }
        }
    }

    public class NodePath
    {
        public NodePath(System.Collections.Generic.List<int> path)
        {
            Path = path;
        }

        public System.Collections.Generic.List<int> Path { get; }
    }
}
