/*
 * Helpers for walking the Esprima syntax tree: a checked downcast for nodes, a conversion from
 * literal tokens to the script's value wrappers, and a filter that keeps nodes of one kind and
 * casts them.
 */
using System.Linq;
using System.Collections.Generic;
using Esprima.Ast;
using Esprima;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting
{
    internal static class EsprimaExtensions
    {
        /// <summary>
        /// When type is given, a mismatch throws a ScriptException at the node's location. Without
        /// it, a node that is not a T yields null.
        /// </summary>
        public static T Cast<T>(this Node node, Nodes? type = null, string message = null) where T : Node
        {
            if (type != null && node.Type != type)
            {
                throw new ScriptException(message ?? $"Expected type {type}, found {node.Type}", node.Location);
            }
            return node as T;
        }

        public static ValueWrapper Wrap(this Literal expr)
        {
            switch (expr.TokenType)
            {
                case TokenType.BooleanLiteral:
                    return new BooleanWrapper(expr.Value is true);
                case TokenType.StringLiteral:
                    return new StringWrapper(expr.Value as string);
                case TokenType.NullLiteral:
                    // A null literal becomes a string wrapper that holds null.
                    return new StringWrapper(null);
                case TokenType.NumericLiteral:
                    // Numeric literals whose value is not a double become 0.
                    return new NumberWrapper(expr.Value is double ? (double)expr.Value : 0);
                default:
                    throw new ScriptException($"Unsupported token type {expr.TokenType}", expr.Location);
            }
        }

        public static IEnumerable<T> WhereOfType<T>(this IEnumerable<Node> nodes, Nodes nodeType) where T : Node
        {
            return nodes.Where(n => n.Type == nodeType).Cast<T>();
        }
    }
}
