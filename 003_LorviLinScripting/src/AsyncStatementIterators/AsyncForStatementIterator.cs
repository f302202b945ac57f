using System.Threading.Tasks;
using Esprima.Ast;

namespace LorviLin.Scripting.AsyncStatementIterators
{
    /// <summary>
    /// Runs a for loop: the init once, in a scope of the loop's own, then the body as long as the
    /// test is true, with the update after each pass. A missing test counts as true.
    /// </summary>
    internal class AsyncForStatementIterator : IAsyncStatementIterator
    {
        private readonly ForStatement _statement;
        private bool _started;

        public Scope Scope { get; }

        public Statement Current => _statement.Body;

        public AsyncForStatementIterator(ForStatement statement, Scope scope, string? label = null)
        {
            _statement = statement;
            Scope = scope.CreateChild();
        }

        public async Task<bool> MoveNextAsync()
        {
            if (!_started)
            {
                _started = true;
                await RunAsync(_statement.Init);
            }
            else
            {
                await RunAsync(_statement.Update);
            }

            return _statement.Test is null || await AsyncBlockStatementIterator.EvaluateConditionAsync(_statement.Test, Scope);
        }

        private async Task RunAsync(Node? node)
        {
            switch (node)
            {
                case null:
                    break;
                case Statement declaration:
                    await new StatementVisitor(declaration, Scope).VisitAsync();
                    break;
                default:
                    await new ExpressionVisitor(Scope).VisitExpressionAsync((Expression) node);
                    break;
            }
        }
    }
}
