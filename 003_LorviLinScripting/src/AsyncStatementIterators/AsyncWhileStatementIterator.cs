using System.Threading.Tasks;
using Esprima.Ast;

namespace LorviLin.Scripting.AsyncStatementIterators
{
    /// <summary>
    /// Gives the loop body again as long as the condition, evaluated before each pass, is true.
    /// </summary>
    internal class AsyncWhileStatementIterator : IAsyncStatementIterator
    {
        private readonly WhileStatement _statement;

        public Scope Scope { get; }

        public Statement Current => _statement.Body;

        public AsyncWhileStatementIterator(WhileStatement statement, Scope scope, string? label = null)
        {
            _statement = statement;
            Scope = scope;
        }

        public Task<bool> MoveNextAsync()
        {
            return AsyncBlockStatementIterator.EvaluateConditionAsync(_statement.Test, Scope);
        }
    }
}
