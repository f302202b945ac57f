using System.Collections.Generic;
using Esprima;
using Esprima.Ast;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting
{
    /// <summary>
    /// Represents a script scope, used for variable scoping.
    /// </summary>
    public class Scope : Dictionary<string, ValueWrapper>
    {
        /// <summary>
        /// Null only for the root scope; lookups and assignments stop there.
        /// </summary>
        private readonly Scope? _parent;

        /// <summary>
        /// Only the root scope preloads console and Math. Child scopes reach them through the
        /// parent chain.
        /// </summary>
        public Scope()
        {
            Add("console", new ConsoleWrapper());
            Add("Math", new MathWrapper());
        }

        private Scope(Scope parentScope)
        {
            _parent = parentScope;
        }


        /// <summary>
        /// Finds an identifier within this scope or any parent if not found.
        /// </summary>
        /// <param name="identifier">The identifier to find.</param>
        /// <returns>A value in case the identifier was found anywhere in the scope hierarchy.</returns>
        /// <exception cref="ScriptException">In case the identifier wasn't found in the whole scope hierarchy.</exception>
        public ValueWrapper Resolve(Identifier identifier)
        {
            // The innermost binding wins, so a child declaration shadows a parent one with the
            // same name.
            if (TryGetValue(identifier.Name ?? throw new System.InvalidOperationException(), out ValueWrapper res))
            {
                return res;
            }

            if (_parent is not null)
            {
                return _parent.Resolve(identifier);
            }

            throw new ScriptException("Unexpected identifier " + identifier.Name, identifier.Location);
        }

        /// <summary>
        /// Updates the nearest scope that already declares the name and never creates a binding. An
        /// undeclared name throws ScriptException.
        /// </summary>
        public void Assign(Identifier identifier, ValueWrapper value)
        {
            string name = identifier.Name ?? throw new System.InvalidOperationException();
            if (ContainsKey(name))
            {
                this[name] = value;
            }
            else if (_parent is not null)
            {
                _parent.Assign(identifier, value);
            }
            else
            {
                throw new ScriptException("Unexpected identifier " + identifier.Name, identifier.Location);
            }
        }

        /// <summary>
        /// Creates a subsidiary scope that will inherit values declared in this scope.
        /// </summary>
        /// <returns>The "child" scope.</returns>
        public Scope CreateChild()
        {
            return new Scope(this);
        }

        /// <summary>
        /// Add function declarations to the scope. When a function declaration
        /// is added to the scope it is basically hoisted in the scope.
        /// </summary>
        /// <param name="nodes">The nodes from which function declarations will be extracted to be added to the scope.</param>
        /// <returns>The same scope.</returns>
        public Scope WithFunctionDeclarations(IEnumerable<Node> nodes)
        {
            // Each function captures this scope, so it sees siblings declared after it. Functions
            // without a name are skipped. Add throws ArgumentException on duplicates, such as two
            // same-named functions in one scope, or a root function named console or Math.
            IEnumerable<FunctionDeclaration> functionDeclarations = nodes.WhereOfType<FunctionDeclaration>(Nodes.FunctionDeclaration);
            foreach (FunctionDeclaration declaration in functionDeclarations)
            {
                if (declaration.Id?.Name is not null)
                {
                    Add(declaration.Id.Name, new JsFunctionWrapper(declaration, this));
                }
            }

            return this;
        }
    }
}
