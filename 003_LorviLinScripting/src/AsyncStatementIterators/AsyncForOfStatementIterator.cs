using System.Collections.Generic;
using System.Threading.Tasks;
using Esprima.Ast;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting.AsyncStatementIterators
{
    /// <summary>
    /// Runs the body once for each element of an array, evaluated once before the first pass. Each
    /// pass declares the loop variable in a fresh child scope.
    /// </summary>
    internal class AsyncForOfStatementIterator : IAsyncStatementIterator
    {
        private readonly ForOfStatement _statement;
        private readonly Scope _parentScope;
        private readonly string _variableName;
        private readonly IEnumerator<ValueWrapper> _elements;

        public Scope Scope { get; private set; }

        public Statement Current => _statement.Body;

        private AsyncForOfStatementIterator(ForOfStatement statement, Scope scope, string variableName, IEnumerable<ValueWrapper> elements)
        {
            _statement = statement;
            _parentScope = scope;
            _variableName = variableName;
            _elements = elements.GetEnumerator();
            Scope = scope;
        }

        public static async Task<AsyncForOfStatementIterator> BuildAsync(ForOfStatement statement, Scope scope, string? label = null)
        {
            VariableDeclaration declaration = statement.Left.Cast<VariableDeclaration>(Nodes.VariableDeclaration,
                "Only a declared variable is supported on the left of for...of");
            string name = declaration.Declarations[0].Id.Cast<Identifier>().Name!;
            ValueWrapper iterable = await new ExpressionVisitor(scope).VisitExpressionAsync(statement.Right);
            ArrayWrapper array = iterable.Cast<ArrayWrapper>(() => new ScriptException("for...of needs an array", statement.Right.Location));
            return new AsyncForOfStatementIterator(statement, scope, name, array.Elements.ToArray());
        }

        public Task<bool> MoveNextAsync()
        {
            if (!_elements.MoveNext())
            {
                return Task.FromResult(false);
            }

            Scope = _parentScope.CreateChild();
            Scope.Add(_variableName, _elements.Current);
            return Task.FromResult(true);
        }
    }
}
